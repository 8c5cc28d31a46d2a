' Copies saved chart appearance settings from the CPGraph2DSetting object held by
' mvarIQueryGraph2DStyle onto its C1 chart control, section by section: chart style, chart area
' with both axes, plot area with bar, pie and fill settings, header, footer, data labels, legend,
' and visual effects. Colors, fonts and booleans are copied as they are. Each integer that becomes
' a chart enum or bounded number first resets the target to a fixed default and is applied only
' when it falls in an accepted range. Any exception is swallowed, so a failure partway leaves
' earlier sections applied and later ones unchanged. The label section also writes a new Compass
' value back into the setting object.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryGraph

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject

#Region " Methods "

#Region " Private Methods "

        ''' <summary>
        ''' Reads everything from mvarIQueryGraph2DStyle: the chart to change comes from
        ''' Chart2DControl and the values come from CPGraph2DSetting. The method returns nothing and
        ''' reports no errors, so a caller cannot tell whether any or all settings were applied. A
        ''' section whose setting object is Nothing is skipped and keeps the control's current
        ''' values for that part.
        ''' </summary>
        Private Sub SetGraph2DPropertiesFromFile()
            ' This Try covers the whole method and its Catch is empty, so an error in any section
            ' stops the rest of the method without notice.
            Try
                ' These checks run from the outer object inward, because each one reads a member
                ' of the object checked just before it. ChartArea, PlotArea and ChartGroups.Group0
                ' are later used without further checks, so this chain keeps the chart area, plot
                ' area and bar or pie steps from failing on Nothing.
                If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
                    Exit Sub
                ElseIf mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then
                    Exit Sub
                ElseIf mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then
                    Exit Sub
                ElseIf mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups Is Nothing Then
                    Exit Sub
                ElseIf mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0 Is Nothing Then
                    Exit Sub
                ElseIf mvarIQueryGraph2DStyle.CPGraph2DSetting Is Nothing Then
                    Exit Sub
                End If

                ' Local alias used by every later section. It refers to the object held in
                ' mvarIQueryGraph2DStyle, so the Compass change in the label section alters that
                ' stored setting.
                Dim objCp2DSetting As CPGraph2DSetting = mvarIQueryGraph2DStyle.CPGraph2DSetting

                'Set Chart Properties
                If Not objCp2DSetting.CPGraph2DChart Is Nothing _
                    AndAlso Not objCp2DSetting.CPGraph2DChart.CPGraph2DStyle Is Nothing Then
                    ' The chart-level style is applied only when both CPGraph2DChart and its
                    ' CPGraph2DStyle are present; otherwise the control's own style is kept.
                    Dim objCP2DStyle As CPGraph2DStyle = objCp2DSetting.CPGraph2DChart.CPGraph2DStyle
                    ' Back colors, font and fore color are assigned directly with no checks,
                    ' unlike the integer fields below.
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.BackColor = objCP2DStyle.BackColor1
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.BackColor2 = objCP2DStyle.BackColor2
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.Font = objCP2DStyle.Font
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.ForeColor = objCP2DStyle.ForeColor

                    ' Each integer field follows the same pattern: reset to a default, then cast
                    ' the stored value only if it is in range. For example, BorderStyle 3 is cast
                    ' to BorderStyleEnum, while 12 or -1 leaves the border at None.
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
                    If objCP2DStyle.BorderStyle >= 0 AndAlso objCP2DStyle.BorderStyle <= 11 Then
                        mvarIQueryGraph2DStyle.Chart2DControl.Style.Border.BorderStyle = CType(objCP2DStyle.BorderStyle, C1.Win.C1Chart.BorderStyleEnum)
                    End If
                    ' Border color and thickness are copied even when BorderStyle was out of range
                    ' and the border was reset to None.
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.Border.Color = objCP2DStyle.BorderColor
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.Border.Thickness = objCP2DStyle.BorderWidth

                    ' Gradient values from 0 to 10 are cast; anything else leaves
                    ' GradientStyleEnum.None.
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.GradientStyle = C1.Win.C1Chart.GradientStyleEnum.None
                    If objCP2DStyle.Gradient >= 0 AndAlso objCP2DStyle.Gradient <= 10 Then
                        mvarIQueryGraph2DStyle.Chart2DControl.Style.GradientStyle = CType(objCP2DStyle.Gradient, C1.Win.C1Chart.GradientStyleEnum)
                    End If
                    ' Unlike the other fields, the accepted hatch range starts at -1. So -1
                    ' through 52 are cast to HatchStyleEnum, and -2 or 53 keep
                    ' HatchStyleEnum.None.
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.HatchStyle = C1.Win.C1Chart.HatchStyleEnum.None
                    If objCP2DStyle.Hatch >= -1 AndAlso objCP2DStyle.Hatch <= 52 Then
                        mvarIQueryGraph2DStyle.Chart2DControl.Style.HatchStyle = CType(objCP2DStyle.Hatch, C1.Win.C1Chart.HatchStyleEnum)
                    End If
                    ' Horizontal values 0 to 4 are cast; anything else leaves Near.
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Near
                    If objCP2DStyle.Horizontal >= 0 AndAlso objCP2DStyle.Horizontal <= 4 Then
                        mvarIQueryGraph2DStyle.Chart2DControl.Style.HorizontalAlignment = CType(objCP2DStyle.Horizontal, C1.Win.C1Chart.AlignHorzEnum)
                    End If
                    ' Vertical values 0 to 2 are cast; anything else leaves Center.
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.VerticalAlignment = C1.Win.C1Chart.AlignVertEnum.Center
                    If objCP2DStyle.Vertical >= 0 AndAlso objCP2DStyle.Vertical <= 2 Then
                        mvarIQueryGraph2DStyle.Chart2DControl.Style.VerticalAlignment = CType(objCP2DStyle.Vertical, C1.Win.C1Chart.AlignVertEnum)
                    End If
                    ' Rotation values 0 to 3 are cast; anything else leaves Rotate0.
                    mvarIQueryGraph2DStyle.Chart2DControl.Style.Rotation = C1.Win.C1Chart.RotationEnum.Rotate0
                    If objCP2DStyle.Rotation >= 0 AndAlso objCP2DStyle.Rotation <= 3 Then
                        mvarIQueryGraph2DStyle.Chart2DControl.Style.Rotation = CType(objCP2DStyle.Rotation, C1.Win.C1Chart.RotationEnum)
                    End If
                End If

                'Set Chart Area Properties
                If Not objCp2DSetting.CPGraph2DChartArea Is Nothing Then
                    If Not objCp2DSetting.CPGraph2DChartArea.CPGraph2DStyle Is Nothing Then
                        ' Applies the same mapping and ranges as the chart-level block, this time
                        ' to ChartArea.Style. Each block repeats the logic, so a change to one
                        ' range has to be made in every block.
                        Dim objCP2DStyle As CPGraph2DStyle = objCp2DSetting.CPGraph2DChartArea.CPGraph2DStyle
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor = objCP2DStyle.BackColor1
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor2 = objCP2DStyle.BackColor2
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Font = objCP2DStyle.Font
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.ForeColor = objCP2DStyle.ForeColor

                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
                        If objCP2DStyle.BorderStyle >= 0 AndAlso objCP2DStyle.BorderStyle <= 11 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Border.BorderStyle = CType(objCP2DStyle.BorderStyle, C1.Win.C1Chart.BorderStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Border.Color = objCP2DStyle.BorderColor
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Border.Thickness = objCP2DStyle.BorderWidth

                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.GradientStyle = C1.Win.C1Chart.GradientStyleEnum.None
                        If objCP2DStyle.Gradient >= 0 AndAlso objCP2DStyle.Gradient <= 10 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.GradientStyle = CType(objCP2DStyle.Gradient, C1.Win.C1Chart.GradientStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.HatchStyle = C1.Win.C1Chart.HatchStyleEnum.None
                        If objCP2DStyle.Hatch >= -1 AndAlso objCP2DStyle.Hatch <= 52 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.HatchStyle = CType(objCP2DStyle.Hatch, C1.Win.C1Chart.HatchStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Near
                        If objCP2DStyle.Horizontal >= 0 AndAlso objCP2DStyle.Horizontal <= 4 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.HorizontalAlignment = CType(objCP2DStyle.Horizontal, C1.Win.C1Chart.AlignHorzEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.VerticalAlignment = C1.Win.C1Chart.AlignVertEnum.Center
                        If objCP2DStyle.Vertical >= 0 AndAlso objCP2DStyle.Vertical <= 2 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.VerticalAlignment = CType(objCP2DStyle.Vertical, C1.Win.C1Chart.AlignVertEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Rotation = C1.Win.C1Chart.RotationEnum.Rotate0
                        If objCP2DStyle.Rotation >= 0 AndAlso objCP2DStyle.Rotation <= 3 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Rotation = CType(objCP2DStyle.Rotation, C1.Win.C1Chart.RotationEnum)
                        End If
                    End If

                    ' The X axis is set only when the chart area setting has an AxisX entry; a
                    ' missing entry leaves the axis as it is.
                    If Not objCp2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing Then
                        Dim objCP2DChartAreaAxis As CPGraph2DChartAreaAxis = objCp2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX

                        ' X annotation rotation is accepted from -90 to 90 degrees. For example,
                        ' 45 is applied, while 120 falls back to 0.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation = 0
                        If objCP2DChartAreaAxis.AnnotationRotation >= -90 AndAlso objCP2DChartAreaAxis.AnnotationRotation <= 90 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation = objCP2DChartAreaAxis.AnnotationRotation
                        End If

                        ' The X compass has two cases: 0 puts the axis at North and 1 at South.
                        ' Any other value keeps the South default.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Compass = C1.Win.C1Chart.CompassEnum.South
                        Select Case objCP2DChartAreaAxis.Compass
                            Case 0
                                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Compass = C1.Win.C1Chart.CompassEnum.North
                            Case 1
                                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Compass = C1.Win.C1Chart.CompassEnum.South
                        End Select
                        ' Grid, reversal, visibility and scrollbar flags are plain booleans and
                        ' are copied as they are.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = objCP2DChartAreaAxis.GridMajor
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = objCP2DChartAreaAxis.GridMinor
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed = objCP2DChartAreaAxis.Reversed
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible = objCP2DChartAreaAxis.Visible
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible = objCP2DChartAreaAxis.Scrollbar
                    End If

                    If Not objCp2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY Is Nothing Then
                        ' The Y axis reads the same CPGraph2DChartAreaAxis type as X, but with
                        ' different ranges and compass directions.
                        Dim objCP2DChartAreaAxis As CPGraph2DChartAreaAxis = objCp2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY

                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation = 0
                        ' The Y range is wider than X: -180 to 180. So a stored 120 is applied
                        ' here but would fall back to 0 on the X axis.
                        If objCP2DChartAreaAxis.AnnotationRotation >= -180 AndAlso objCP2DChartAreaAxis.AnnotationRotation <= 180 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation = objCP2DChartAreaAxis.AnnotationRotation
                        End If

                        ' For the Y axis, 0 maps to East and 1 to West. Any other value keeps
                        ' East.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Compass = C1.Win.C1Chart.CompassEnum.East
                        Select Case objCP2DChartAreaAxis.Compass
                            Case 0
                                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Compass = C1.Win.C1Chart.CompassEnum.East
                            Case 1
                                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Compass = C1.Win.C1Chart.CompassEnum.West
                        End Select
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = objCP2DChartAreaAxis.GridMajor
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = objCP2DChartAreaAxis.GridMinor
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed = objCP2DChartAreaAxis.Reversed
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible = objCP2DChartAreaAxis.Visible
                        ' The Y scrollbar is always hidden; the stored Scrollbar flag is read only
                        ' for the X axis.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ScrollBar.Visible = False
                    End If
                End If

                'Set Plot Area Properties
                If Not objCp2DSetting.CPGraph2DPlotArea Is Nothing Then
                    ' The plot area takes only colors, gradient and hatch from its style. Font,
                    ' border, alignment and rotation in the same CPGraph2DStyle are not read here.
                    If Not objCp2DSetting.CPGraph2DPlotArea.CPGraph2DStyle Is Nothing Then
                        Dim objCP2DStyle As CPGraph2DStyle = objCp2DSetting.CPGraph2DPlotArea.CPGraph2DStyle
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = objCP2DStyle.BackColor1
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor2 = objCP2DStyle.BackColor2
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.ForeColor = objCP2DStyle.ForeColor

                        ' Same 0 to 10 gradient range and None default as the other style blocks.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = C1.Win.C1Chart.GradientStyleEnum.None
                        If objCP2DStyle.Gradient >= 0 AndAlso objCP2DStyle.Gradient <= 10 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(objCP2DStyle.Gradient, C1.Win.C1Chart.GradientStyleEnum)
                        End If
                        ' Same -1 to 52 hatch range as elsewhere, applied to the plot area fill.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = C1.Win.C1Chart.HatchStyleEnum.None
                        If objCP2DStyle.Hatch >= -1 AndAlso objCP2DStyle.Hatch <= 52 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = CType(objCP2DStyle.Hatch, C1.Win.C1Chart.HatchStyleEnum)
                        End If
                    End If

                    ' Bar settings go to ChartGroups.Group0.Bar, which the guard at the top
                    ' checked for Nothing. They are written whatever the current chart type is.
                    If Not objCp2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaBar Is Nothing Then
                        Dim objCP2DPlotAreaBar As CPGraph2DPlotAreaBar = objCp2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaBar
                        ' Appearance 0 to 3 is cast to BarAppearanceEnum; any other value leaves
                        ' Bar.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.Appearance = C1.Win.C1Chart.BarAppearanceEnum.Bar
                        If objCP2DPlotAreaBar.Appearance >= 0 AndAlso objCP2DPlotAreaBar.Appearance <= 3 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.Appearance = CType(objCP2DPlotAreaBar.Appearance, C1.Win.C1Chart.BarAppearanceEnum)
                        End If
                        ' Both cluster defaults are reset before two separate checks, each from 0
                        ' to 100. For example, overlap 150 with width 60 gives overlap 0 and width
                        ' 60, and width -5 gives the default width 85.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.ClusterOverlap = 0
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.ClusterWidth = 85
                        If objCP2DPlotAreaBar.ClusterOverlap >= 0 AndAlso objCP2DPlotAreaBar.ClusterOverlap <= 100 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.ClusterOverlap = objCP2DPlotAreaBar.ClusterOverlap
                        End If
                        If objCP2DPlotAreaBar.ClusterWidth >= 0 AndAlso objCP2DPlotAreaBar.ClusterWidth <= 100 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.ClusterWidth = objCP2DPlotAreaBar.ClusterWidth
                        End If
                        ' Multirow is copied with no check.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.MultiRow = objCP2DPlotAreaBar.Multirow
                    End If

                    ' Pie settings also go to Group0 whatever its chart type, so they are stored
                    ' even on a bar chart.
                    If Not objCp2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaPie Is Nothing Then
                        Dim objCP2DPlotAreaPie As CPGraph2DPlotAreaPie = objCp2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaPie
                        ' All three pie values are reset to 0 first, so each one that is out of
                        ' range ends at 0 and not at its earlier value.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.InnerRadius = 0
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.OtherOffset = 0
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.Start = 0
                        ' Inner radius is accepted from 0 to 100.
                        If objCP2DPlotAreaPie.InnerRadius >= 0 AndAlso objCP2DPlotAreaPie.InnerRadius <= 100 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.InnerRadius = objCP2DPlotAreaPie.InnerRadius
                        End If
                        ' The setting's Offset goes to the control's OtherOffset property,
                        ' accepted from 0 to 100.
                        If objCP2DPlotAreaPie.Offset >= 0 AndAlso objCP2DPlotAreaPie.Offset <= 100 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.OtherOffset = objCP2DPlotAreaPie.Offset
                        End If
                        ' Start is accepted only from 0 to 66. For example, 30 is applied, while
                        ' 90 falls back to 0.
                        If objCP2DPlotAreaPie.Start >= 0 AndAlso objCP2DPlotAreaPie.Start <= 66 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.Start = objCP2DPlotAreaPie.Start
                        End If
                    End If


                    ' The fill-style block sets series transparency and plot area boxing.
                    If Not objCp2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle Is Nothing Then
                        ' Limiting Alpha to 0 through 255 keeps the CByte conversion below from
                        ' overflowing. An out-of-range Alpha leaves every series' alpha untouched
                        ' rather than resetting it.
                        If objCp2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Alpha >= 0 AndAlso _
                            objCp2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Alpha <= 255 Then
                            ' The loop needs ChartData and SeriesList. An empty list leaves the
                            ' loop with nothing to do, and only series already in the list at this
                            ' moment receive the alpha.
                            If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData Is Nothing AndAlso _
                                Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList Is Nothing Then
                                For Each objChartDataSeries As C1.Win.C1Chart.ChartDataSeries In mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList
                                    ' Every series in Group0 gets the same alpha; nothing is set
                                    ' per series.
                                    objChartDataSeries.FillStyle.Alpha = CByte(objCp2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Alpha)
                                Next
                            End If
                        End If

                        ' Boxed is applied whether or not Alpha was in range.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.Boxed = objCp2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Boxed
                    End If
                End If

                'Set Header Properties
                If Not objCp2DSetting.CPGraph2DHeader Is Nothing Then
                    ' The header uses the same style mapping and ranges as the chart-level block.
                    If Not objCp2DSetting.CPGraph2DHeader.CPGraph2DStyle Is Nothing Then
                        Dim objCP2DStyle As CPGraph2DStyle = objCp2DSetting.CPGraph2DHeader.CPGraph2DStyle
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.BackColor = objCP2DStyle.BackColor1
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.BackColor2 = objCP2DStyle.BackColor2
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Font = objCP2DStyle.Font
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.ForeColor = objCP2DStyle.ForeColor

                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
                        If objCP2DStyle.BorderStyle >= 0 AndAlso objCP2DStyle.BorderStyle <= 11 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Border.BorderStyle = CType(objCP2DStyle.BorderStyle, C1.Win.C1Chart.BorderStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Border.Color = objCP2DStyle.BorderColor
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Border.Thickness = objCP2DStyle.BorderWidth

                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.GradientStyle = C1.Win.C1Chart.GradientStyleEnum.None
                        If objCP2DStyle.Gradient >= 0 AndAlso objCP2DStyle.Gradient <= 10 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.GradientStyle = CType(objCP2DStyle.Gradient, C1.Win.C1Chart.GradientStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.HatchStyle = C1.Win.C1Chart.HatchStyleEnum.None
                        If objCP2DStyle.Hatch >= -1 AndAlso objCP2DStyle.Hatch <= 52 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.HatchStyle = CType(objCP2DStyle.Hatch, C1.Win.C1Chart.HatchStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Near
                        If objCP2DStyle.Horizontal >= 0 AndAlso objCP2DStyle.Horizontal <= 4 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.HorizontalAlignment = CType(objCP2DStyle.Horizontal, C1.Win.C1Chart.AlignHorzEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.VerticalAlignment = C1.Win.C1Chart.AlignVertEnum.Center
                        If objCP2DStyle.Vertical >= 0 AndAlso objCP2DStyle.Vertical <= 2 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.VerticalAlignment = CType(objCP2DStyle.Vertical, C1.Win.C1Chart.AlignVertEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Rotation = C1.Win.C1Chart.RotationEnum.Rotate0
                        If objCP2DStyle.Rotation >= 0 AndAlso objCP2DStyle.Rotation <= 3 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Rotation = CType(objCP2DStyle.Rotation, C1.Win.C1Chart.RotationEnum)
                        End If
                    End If
                    ' The title settings control the header's visibility, position and text.
                    If Not objCp2DSetting.CPGraph2DHeader.CPGraph2DTitle Is Nothing Then
                        Dim objCP2DTitle As CPGraph2DTitle = objCp2DSetting.CPGraph2DHeader.CPGraph2DTitle
                        ' Enabled decides whether the header is shown at all.
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible = objCP2DTitle.Enabled
                        ' Title compass 0 to 3 maps to North, South, East and West in that order.
                        ' Any other value keeps the East default.
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = C1.Win.C1Chart.CompassEnum.East
                        Select Case objCP2DTitle.Compass
                            Case 0
                                mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = C1.Win.C1Chart.CompassEnum.North
                            Case 1
                                mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = C1.Win.C1Chart.CompassEnum.South
                            Case 2
                                mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = C1.Win.C1Chart.CompassEnum.East
                            Case 3
                                mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = C1.Win.C1Chart.CompassEnum.West
                        End Select
                        ' The title string becomes the header text with no check for Nothing or an
                        ' empty value.
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Text = objCP2DTitle.Title
                    End If
                End If

                'Set Footer Properties
                If Not objCp2DSetting.CPGraph2DFooter Is Nothing Then
                    ' The footer repeats the header logic exactly, with the same ranges and
                    ' defaults.
                    If Not objCp2DSetting.CPGraph2DFooter.CPGraph2DStyle Is Nothing Then
                        Dim objCP2DStyle As CPGraph2DStyle = objCp2DSetting.CPGraph2DFooter.CPGraph2DStyle
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.BackColor = objCP2DStyle.BackColor1
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.BackColor2 = objCP2DStyle.BackColor2
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Font = objCP2DStyle.Font
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.ForeColor = objCP2DStyle.ForeColor

                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
                        If objCP2DStyle.BorderStyle >= 0 AndAlso objCP2DStyle.BorderStyle <= 11 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Border.BorderStyle = CType(objCP2DStyle.BorderStyle, C1.Win.C1Chart.BorderStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Border.Color = objCP2DStyle.BorderColor
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Border.Thickness = objCP2DStyle.BorderWidth

                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.GradientStyle = C1.Win.C1Chart.GradientStyleEnum.None
                        If objCP2DStyle.Gradient >= 0 AndAlso objCP2DStyle.Gradient <= 10 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.GradientStyle = CType(objCP2DStyle.Gradient, C1.Win.C1Chart.GradientStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.HatchStyle = C1.Win.C1Chart.HatchStyleEnum.None
                        If objCP2DStyle.Hatch >= -1 AndAlso objCP2DStyle.Hatch <= 52 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.HatchStyle = CType(objCP2DStyle.Hatch, C1.Win.C1Chart.HatchStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Near
                        If objCP2DStyle.Horizontal >= 0 AndAlso objCP2DStyle.Horizontal <= 4 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.HorizontalAlignment = CType(objCP2DStyle.Horizontal, C1.Win.C1Chart.AlignHorzEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.VerticalAlignment = C1.Win.C1Chart.AlignVertEnum.Center
                        If objCP2DStyle.Vertical >= 0 AndAlso objCP2DStyle.Vertical <= 2 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.VerticalAlignment = CType(objCP2DStyle.Vertical, C1.Win.C1Chart.AlignVertEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Rotation = C1.Win.C1Chart.RotationEnum.Rotate0
                        If objCP2DStyle.Rotation >= 0 AndAlso objCP2DStyle.Rotation <= 3 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Rotation = CType(objCP2DStyle.Rotation, C1.Win.C1Chart.RotationEnum)
                        End If
                    End If
                    ' The footer title uses the same compass mapping as the header: 0 North, 1
                    ' South, 2 East, 3 West, otherwise East.
                    If Not objCp2DSetting.CPGraph2DFooter.CPGraph2DTitle Is Nothing Then
                        Dim objCP2DTitle As CPGraph2DTitle = objCp2DSetting.CPGraph2DFooter.CPGraph2DTitle
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible = objCP2DTitle.Enabled
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = C1.Win.C1Chart.CompassEnum.East
                        Select Case objCP2DTitle.Compass
                            Case 0
                                mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = C1.Win.C1Chart.CompassEnum.North
                            Case 1
                                mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = C1.Win.C1Chart.CompassEnum.South
                            Case 2
                                mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = C1.Win.C1Chart.CompassEnum.East
                            Case 3
                                mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = C1.Win.C1Chart.CompassEnum.West
                        End Select
                        ' Footer text is taken directly from the stored title.
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text = objCP2DTitle.Title
                    End If
                End If

                'Set Chart Labels Properties
                If Not objCp2DSetting.CPGraph2DChartLabel Is Nothing Then
                    ' The label style is written to DefaultLabelStyle, which sets the style for
                    ' labels through the default rather than for each label.
                    If Not objCp2DSetting.CPGraph2DChartLabel.CPGraph2DStyle Is Nothing Then
                        Dim objCP2DStyle As CPGraph2DStyle = objCp2DSetting.CPGraph2DChartLabel.CPGraph2DStyle
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.BackColor = objCP2DStyle.BackColor1
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.BackColor2 = objCP2DStyle.BackColor2
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Font = objCP2DStyle.Font
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.ForeColor = objCP2DStyle.ForeColor

                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
                        If objCP2DStyle.BorderStyle >= 0 AndAlso objCP2DStyle.BorderStyle <= 11 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Border.BorderStyle = CType(objCP2DStyle.BorderStyle, C1.Win.C1Chart.BorderStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Border.Color = objCP2DStyle.BorderColor
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Border.Thickness = objCP2DStyle.BorderWidth

                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.GradientStyle = C1.Win.C1Chart.GradientStyleEnum.None
                        If objCP2DStyle.Gradient >= 0 AndAlso objCP2DStyle.Gradient <= 10 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.GradientStyle = CType(objCP2DStyle.Gradient, C1.Win.C1Chart.GradientStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.HatchStyle = C1.Win.C1Chart.HatchStyleEnum.None
                        If objCP2DStyle.Hatch >= -1 AndAlso objCP2DStyle.Hatch <= 52 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.HatchStyle = CType(objCP2DStyle.Hatch, C1.Win.C1Chart.HatchStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Near
                        If objCP2DStyle.Horizontal >= 0 AndAlso objCP2DStyle.Horizontal <= 4 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.HorizontalAlignment = CType(objCP2DStyle.Horizontal, C1.Win.C1Chart.AlignHorzEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.VerticalAlignment = C1.Win.C1Chart.AlignVertEnum.Center
                        If objCP2DStyle.Vertical >= 0 AndAlso objCP2DStyle.Vertical <= 2 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.VerticalAlignment = CType(objCP2DStyle.Vertical, C1.Win.C1Chart.AlignVertEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Rotation = C1.Win.C1Chart.RotationEnum.Rotate0
                        If objCP2DStyle.Rotation >= 0 AndAlso objCP2DStyle.Rotation <= 3 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Rotation = CType(objCP2DStyle.Rotation, C1.Win.C1Chart.RotationEnum)
                        End If
                    End If
                    ' Per-label placement is applied only when data values are shown and a label
                    ' property exists. Otherwise the existing labels keep their compass, offset
                    ' and connection.
                    If Not objCp2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty Is Nothing AndAlso mvarIQueryGraph2DStyle.ShowDataValues Then
                        Dim objCP2DLabelProperty As CPGraph2DLabelProperty = objCp2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty
                        ' mvarBolOK stays True only if Compass is 10, Connected is True and Offset
                        ' is 10. In that case the loop is skipped and every label keeps its own
                        ' placement.
                        Dim mvarBolOK As Boolean = True
                        If mvarBolOK Then
                            ' The Compass test runs before the rewrite below, so the value 10 is
                            ' detected first and then replaced.
                            mvarBolOK = objCP2DLabelProperty.Compass = 10
                            If mvarBolOK Then
                                ' When Compass was 10, the stored value is replaced according to
                                ' Group0's chart type. Pie, Radar and Polar charts get 9 and all
                                ' other types get 0. This writes into the setting object, so a
                                ' later call no longer sees 10.
                                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie _
                                Or mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Radar _
                                Or mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Polar Then
                                    objCP2DLabelProperty.Compass = 9
                                Else
                                    objCP2DLabelProperty.Compass = 0
                                End If
                            End If
                        End If
                        If mvarBolOK Then
                            ' Checked only if the compass test passed; a False Connected makes
                            ' mvarBolOK False and sends control into the label loop.
                            mvarBolOK = objCP2DLabelProperty.Connected
                        End If
                        If mvarBolOK Then
                            ' The offset test comes last. For example, Compass 10, Connected True
                            ' and Offset 5 gives False here, and the labels then receive the
                            ' rewritten compass and offset 5.
                            mvarBolOK = objCP2DLabelProperty.Offset = 10
                        End If
                        If Not mvarBolOK Then
                            ' This inner Try keeps a label failure from reaching the outer Catch,
                            ' so the legend and visual effects sections still run.
                            Try
                                ' Exit Try leaves this inner block and continues with the legend
                                ' section.
                                If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing Then Exit Try
                                If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing Then Exit Try
                                ' With no labels in the collection, there is nothing to update.
                                If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count <= 0 Then Exit Try
                                ' Every label in the collection receives the same compass, offset
                                ' and connection values.
                                For Each objChartLabel As C1.Win.C1Chart.Label In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                                    ' Compass 0 to 10 is cast to LabelCompassEnum. Because the
                                    ' rewrite above can run first, this may be the 9 or 0 set
                                    ' there rather than the saved value.
                                    If objCP2DLabelProperty.Compass >= 0 AndAlso objCP2DLabelProperty.Compass <= 10 Then
                                        objChartLabel.Compass = CType(objCP2DLabelProperty.Compass, C1.Win.C1Chart.LabelCompassEnum)
                                    End If
                                    ' An Offset of 10 leaves each label's current offset as it is;
                                    ' any other value overwrites it.
                                    If Not objCP2DLabelProperty.Offset = 10 Then objChartLabel.Offset = objCP2DLabelProperty.Offset
                                    ' Connected is always written, even when the compass and
                                    ' offset were left unchanged.
                                    objChartLabel.Connected = objCP2DLabelProperty.Connected
                                Next
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                End If

                'Set Legend Properties
                If Not objCp2DSetting.CPGraph2DLegend Is Nothing Then
                    ' The legend uses the same style mapping and ranges as the other style blocks.
                    If Not objCp2DSetting.CPGraph2DLegend.CPGraph2DStyle Is Nothing Then
                        Dim objCP2DStyle As CPGraph2DStyle = objCp2DSetting.CPGraph2DLegend.CPGraph2DStyle
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.BackColor = objCP2DStyle.BackColor1
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.BackColor2 = objCP2DStyle.BackColor2
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Font = objCP2DStyle.Font
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.ForeColor = objCP2DStyle.ForeColor

                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
                        If objCP2DStyle.BorderStyle >= 0 AndAlso objCP2DStyle.BorderStyle <= 11 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Border.BorderStyle = CType(objCP2DStyle.BorderStyle, C1.Win.C1Chart.BorderStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Border.Color = objCP2DStyle.BorderColor
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Border.Thickness = objCP2DStyle.BorderWidth

                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.GradientStyle = C1.Win.C1Chart.GradientStyleEnum.None
                        If objCP2DStyle.Gradient >= 0 AndAlso objCP2DStyle.Gradient <= 10 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.GradientStyle = CType(objCP2DStyle.Gradient, C1.Win.C1Chart.GradientStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.HatchStyle = C1.Win.C1Chart.HatchStyleEnum.None
                        If objCP2DStyle.Hatch >= -1 AndAlso objCP2DStyle.Hatch <= 52 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.HatchStyle = CType(objCP2DStyle.Hatch, C1.Win.C1Chart.HatchStyleEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Near
                        If objCP2DStyle.Horizontal >= 0 AndAlso objCP2DStyle.Horizontal <= 4 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.HorizontalAlignment = CType(objCP2DStyle.Horizontal, C1.Win.C1Chart.AlignHorzEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.VerticalAlignment = C1.Win.C1Chart.AlignVertEnum.Center
                        If objCP2DStyle.Vertical >= 0 AndAlso objCP2DStyle.Vertical <= 2 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.VerticalAlignment = CType(objCP2DStyle.Vertical, C1.Win.C1Chart.AlignVertEnum)
                        End If
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Rotation = C1.Win.C1Chart.RotationEnum.Rotate0
                        If objCP2DStyle.Rotation >= 0 AndAlso objCP2DStyle.Rotation <= 3 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Rotation = CType(objCP2DStyle.Rotation, C1.Win.C1Chart.RotationEnum)
                        End If
                    End If
                    ' The legend property controls whether the legend is shown, where it sits, its
                    ' orientation and its order.
                    If Not objCp2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty Is Nothing Then
                        Dim objCP2DLegendProperty As CPGraph2DLegendProperty = objCp2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Visible = objCP2DLegendProperty.Enabled
                        ' Legend compass uses the same 0 to 3 mapping as the header, with East for
                        ' any other value.
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.East
                        Select Case objCP2DLegendProperty.Compass
                            Case 0
                                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.North
                            Case 1
                                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.South
                            Case 2
                                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.East
                            Case 3
                                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.West
                        End Select
                        ' Orientation 0 to 4 maps to Auto, Horizontal, Vertical,
                        ' ThisSideUpVertical and RotatedVertical. Any other value keeps Auto.
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = C1.Win.C1Chart.LegendOrientationEnum.Auto
                        Select Case objCP2DLegendProperty.Orientation
                            Case 0
                                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = C1.Win.C1Chart.LegendOrientationEnum.Auto
                            Case 1
                                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = C1.Win.C1Chart.LegendOrientationEnum.Horizontal
                            Case 2
                                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = C1.Win.C1Chart.LegendOrientationEnum.Vertical
                            Case 3
                                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = C1.Win.C1Chart.LegendOrientationEnum.ThisSideUpVertical
                            Case 4
                                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = C1.Win.C1Chart.LegendOrientationEnum.RotatedVertical
                        End Select
                        ' Reversed is copied with no check.
                        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Reversed = objCP2DLegendProperty.Reversed
                    End If
                End If

                'Set VisualEffects Properties
                If Not objCp2DSetting.CPGraph2DVisualEffects Is Nothing Then
                    ' Only VisualEffects.Styles(0) is configured. If that entry does not exist,
                    ' the access fails and the outer Catch ends the method.
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled = objCp2DSetting.CPGraph2DVisualEffects.Enabled
                    ' Brightness, saturation and hue shift are copied without range checks, unlike
                    ' the style integers.
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Brightness = objCp2DSetting.CPGraph2DVisualEffects.Brightness
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Saturation = objCp2DSetting.CPGraph2DVisualEffects.Saturation
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.HueShift = objCp2DSetting.CPGraph2DVisualEffects.HueShift
                    ' Angle and Rounding are converted with CSng. Edge width, light, and shadow
                    ' values below are assigned as they are.
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Angle = CSng(objCp2DSetting.CPGraph2DVisualEffects.Angle)
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Rounding = CSng(objCp2DSetting.CPGraph2DVisualEffects.Rounding)
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Width = objCp2DSetting.CPGraph2DVisualEffects.Width
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Focus = objCp2DSetting.CPGraph2DVisualEffects.Focus
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Intensity = objCp2DSetting.CPGraph2DVisualEffects.Intensity
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Scale = objCp2DSetting.CPGraph2DVisualEffects.Scale
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shift = objCp2DSetting.CPGraph2DVisualEffects.Shift
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Size = objCp2DSetting.CPGraph2DVisualEffects.Size
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Offset = objCp2DSetting.CPGraph2DVisualEffects.Offset
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Transparency = objCp2DSetting.CPGraph2DVisualEffects.Transparency
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Soft = objCp2DSetting.CPGraph2DVisualEffects.Soft
                    ' Radial is set before the Select, so any Gradient value other than 0, 1 or 2
                    ' keeps Radial.
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient = C1.Win.C1Chart.LightGradientEnum.Radial
                    ' Scalable and ScaleEffect are fixed at True and 0.25 and are not read from
                    ' the setting.
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Scalable = True
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).ScaleEffect = 0.25F
                    ' Gradient 0, 1 and 2 map to Radial, Horizontal and Vertical light gradients.
                    Select Case objCp2DSetting.CPGraph2DVisualEffects.Gradient
                        Case 0
                            mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient = C1.Win.C1Chart.LightGradientEnum.Radial
                        Case 1
                            mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient = C1.Win.C1Chart.LightGradientEnum.Horizontal
                        Case 2
                            mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient = C1.Win.C1Chart.LightGradientEnum.Vertical
                    End Select
                    ' Shape 0, 1 and 2 map to Flat, Curved and Cylinder. Any other value keeps the
                    ' Flat default set here.
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape = C1.Win.C1Chart.LightShapeEnum.Flat
                    Select Case objCp2DSetting.CPGraph2DVisualEffects.Shape
                        Case 0
                            mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape = C1.Win.C1Chart.LightShapeEnum.Flat
                        Case 1
                            mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape = C1.Win.C1Chart.LightShapeEnum.Curved
                        Case 2
                            mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape = C1.Win.C1Chart.LightShapeEnum.Cylinder
                    End Select
                End If

            Catch ex As Exception

            End Try
        End Sub

#End Region

#End Region

    End Class
End Namespace
