' Copies saved 2D chart settings from `mvarIQueryGraph2DStyle.CPGraph2DSetting` onto the C1Chart
' control in `mvarIQueryGraph2DStyle.Chart2DControl`. It works section by section: chart, chart
' area with both axes, plot area with bar, pie and fill, header, footer, labels, legend and visual
' effects. A section is skipped when its settings object is Nothing. Each numeric code is checked
' against a range or a `Select Case` before it is cast. When a code is out of range, the property
' first gets a fixed default, so earlier values never leak through. The fill alpha and
' label-connection steps act on the series and labels the control already holds, so those must
' exist before the call.
Imports C1.Win.C1Chart

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject

#Region "Apply Graph 2D Property From File"

        ''' <summary>
        ''' Reads only from the settings object and writes only to the chart control, except in the
        ''' label section, which writes a corrected `Compass` back into the label settings. It
        ''' returns nothing. Every failure is swallowed by the outer `Catch`, so an exception part
        ''' way through leaves the earlier sections applied and the later ones unapplied.
        ''' </summary>
        Private Sub SetGraph2DPropertiesFromFile_MeasurePair()

            ' Any exception raised below lands in the empty `Catch` at the end. Callers therefore
            ' never see a failure, and the chart may be left partly styled.
            Try

                ' The code below dereferences `ChartArea`, `PlotArea`, `ChartGroups` and `Group0`
                ' without checking them again. These guards make the whole method a no-op when any
                ' of them is missing, instead of failing halfway.
                If Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Exit Sub
                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Exit Sub
                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then Exit Sub
                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups Is Nothing Then Exit Sub
                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0 Is Nothing Then Exit Sub

                ' Without saved settings there is nothing to copy, so the control keeps whatever
                ' styling it already has.
                If Me.mvarIQueryGraph2DStyle.CPGraph2DSetting Is Nothing Then Exit Sub

                ' Inside this block, a leading dot means a member of the settings object, while
                ' `Me.mvarIQueryGraph2DStyle.Chart2DControl` is always the chart being changed.
                ' Nested `With` blocks rebind the dot to the current section's settings.
                With Me.mvarIQueryGraph2DStyle.CPGraph2DSetting

                    ' Chart

                    If Not (.CPGraph2DChart Is Nothing) AndAlso Not (.CPGraph2DChart.CPGraph2DStyle Is Nothing) Then

                        ' Whole-chart style: colours, font and fore colour are copied as they are.
                        ' Border, fill, alignment and rotation codes are range-checked against the
                        ' enum they are cast to.
                        With .CPGraph2DChart.CPGraph2DStyle

                            ' `BackColor1` from the settings maps to the control's `BackColor`,
                            ' and `BackColor2` maps to `BackColor2`. Neither colour is validated.
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.BackColor = .BackColor1
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.BackColor2 = .BackColor2

                            ' Font :
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.Font = .Font

                            ' Font Color :
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.ForeColor = .ForeColor

                            ' Border :
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.Border.BorderStyle = BorderStyleEnum.None
                            ' The border is reset to `None` first so that an out-of-range code
                            ' never leaves the previous border in place. For example, a stored 5
                            ' is cast to `BorderStyleEnum`, while 12 or -1 fails the 0–11 test and
                            ' the border stays `None`.
                            If .BorderStyle >= 0 AndAlso .BorderStyle <= 11 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.Border.BorderStyle = CType(.BorderStyle, BorderStyleEnum)
                            ' Border colour and thickness are copied even when the style code was
                            ' rejected and the border is `None`. The thickness value is not
                            ' range-checked.
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.Border.Color = .BorderColor
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.Border.Thickness = .BorderWidth

                            ' Fill Effects :
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.GradientStyle = GradientStyleEnum.None
                            ' Gradient codes 0–10 are cast to `GradientStyleEnum`. Anything else,
                            ' such as 11, keeps the `None` written just above.
                            If .Gradient >= 0 AndAlso .Gradient <= 10 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.GradientStyle = CType(.Gradient, GradientStyleEnum)
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.HatchStyle = HatchStyleEnum.None
                            ' Hatch accepts -1 through 52, unlike the other codes, which start at
                            ' 0. A stored 53 keeps `HatchStyleEnum.None`.
                            If .Hatch >= -1 AndAlso .Hatch <= 52 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.HatchStyle = CType(.Hatch, HatchStyleEnum)

                            ' Alignment :
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.HorizontalAlignment = AlignHorzEnum.Near
                            ' Horizontal codes 0–4 and vertical codes 0–2 are cast directly.
                            ' Outside those ranges the alignment falls back to `Near` horizontally
                            ' and `Center` vertically.
                            If .Horizontal >= 0 AndAlso .Horizontal <= 4 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.HorizontalAlignment = CType(.Horizontal, AlignHorzEnum)
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.VerticalAlignment = AlignVertEnum.Center
                            If .Vertical >= 0 AndAlso .Vertical <= 2 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.VerticalAlignment = CType(.Vertical, AlignVertEnum)

                            ' Rotation:
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.Rotation = RotationEnum.Rotate0
                            ' Only rotation codes 0–3 are accepted. For example, a stored 4 leaves
                            ' `Rotate0`.
                            If .Rotation >= 0 AndAlso .Rotation <= 3 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Style.Rotation = CType(.Rotation, RotationEnum)

                        End With

                    End If

                    ' Chart Area

                    If Not (.CPGraph2DChartArea Is Nothing) Then

                        ' Chart Area Style

                        If Not (.CPGraph2DChartArea.CPGraph2DStyle Is Nothing) Then

                            ' The chart-area style uses the same copy rules and ranges as the
                            ' whole-chart style above, applied to `ChartArea.Style`.
                            With .CPGraph2DChartArea.CPGraph2DStyle

                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor = .BackColor1
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor2 = .BackColor2

                                ' Font :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Font = .Font

                                ' Font Color :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.ForeColor = .ForeColor

                                ' Border :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Border.BorderStyle = BorderStyleEnum.None
                                ' Same reset-then-cast pattern: border 0–11, gradient 0–10, hatch
                                ' -1–52, horizontal 0–4, vertical 0–2, rotation 0–3. A failed
                                ' check keeps the default written on the line before it.
                                If .BorderStyle >= 0 AndAlso .BorderStyle <= 11 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Border.BorderStyle = CType(.BorderStyle, BorderStyleEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Border.Color = .BorderColor
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Border.Thickness = .BorderWidth

                                ' Fill Effects :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.GradientStyle = GradientStyleEnum.None
                                If .Gradient >= 0 AndAlso .Gradient <= 10 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.GradientStyle = CType(.Gradient, GradientStyleEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.HatchStyle = HatchStyleEnum.None
                                If .Hatch >= -1 AndAlso .Hatch <= 52 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.HatchStyle = CType(.Hatch, HatchStyleEnum)

                                ' Alignment :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.HorizontalAlignment = AlignHorzEnum.Near
                                If .Horizontal >= 0 AndAlso .Horizontal <= 4 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.HorizontalAlignment = CType(.Horizontal, AlignHorzEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.VerticalAlignment = AlignVertEnum.Center
                                If .Vertical >= 0 AndAlso .Vertical <= 2 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.VerticalAlignment = CType(.Vertical, AlignVertEnum)

                                ' Rotation:
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Rotation = RotationEnum.Rotate0
                                If .Rotation >= 0 AndAlso .Rotation <= 3 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.Rotation = CType(.Rotation, RotationEnum)

                            End With

                        End If

                        ' X Axis

                        If Not (.CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing) Then

                            ' X-axis settings. Rotation is limited to ±90 degrees, and placement
                            ' accepts only two codes.
                            With .CPGraph2DChartArea.CPGraph2DChartAreaAxisX

                                ' Reset to 0 first so that out-of-range angles don't keep an old
                                ' value. For example, 45 is applied, while 120 fails the -90–90
                                ' test and leaves 0.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation = 0
                                If .AnnotationRotation >= -90 AndAlso .AnnotationRotation <= 90 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation = .AnnotationRotation

                                ' Defaults to `South`. Code 0 moves the axis to `North` and code 1
                                ' keeps `South`. Any other code, such as 2, also ends as `South`.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Compass = CompassEnum.South
                                Select Case .Compass

                                    Case 0
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Compass = CompassEnum.North
                                    Case 1
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Compass = CompassEnum.South

                                End Select

                                ' Grid, reversal, visibility and scrollbar flags are copied
                                ' straight from the settings with no checks.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = .GridMajor
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = .GridMinor
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed = .Reversed
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible = .Visible
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible = .Scrollbar

                            End With

                        End If

                        ' Y Axis

                        If Not (.CPGraph2DChartArea.CPGraph2DChartAreaAxisY Is Nothing) Then

                            ' Y-axis settings. Rotation allows a wider range than the X axis, and
                            ' placement is `West`/`East` rather than `North`/`South`.
                            With .CPGraph2DChartArea.CPGraph2DChartAreaAxisY

                                ' Reset to 0, then any angle from -180 to 180 is applied. For
                                ' example, 120 is kept here, whereas the same value on the X axis
                                ' would fall back to 0.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation = 0
                                If .AnnotationRotation >= -180 AndAlso .AnnotationRotation <= 180 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation = .AnnotationRotation

                                ' Defaults to `West`. Code 0 gives `West` and code 1 gives `East`.
                                ' Any other code stays `West`.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Compass = CompassEnum.West
                                Select Case .Compass

                                    Case 0
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Compass = CompassEnum.West
                                    Case 1
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Compass = CompassEnum.East

                                End Select

                                ' Grid, reversal and visibility flags are copied as stored. Unlike
                                ' on the X axis, the scrollbar below is always switched off
                                ' regardless of the settings.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = .GridMajor
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = .GridMinor
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed = .Reversed
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible = .Visible
                                ' Trong MSCHART y lon y nho co chung thuoc tinh Scrollbar.Visible
                                ' => se enable scroll y nho tren y lon
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ScrollBar.Visible = False

                            End With

                        End If

                    End If

                    ' Plot Area

                    If Not (.CPGraph2DPlotArea Is Nothing) Then

                        ' Style

                        If Not (.CPGraph2DPlotArea.CPGraph2DStyle Is Nothing) Then

                            ' Only colours and fill effects are copied for the plot area. The
                            ' stored font, border, alignment and rotation values are not used for
                            ' it.
                            With .CPGraph2DPlotArea.CPGraph2DStyle

                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = .BackColor1
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor2 = .BackColor2

                                ' Font Color :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.ForeColor = .ForeColor

                                ' Fill Effects :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = GradientStyleEnum.None
                                ' Gradient 0–10 and hatch -1–52 are accepted. Otherwise the plot
                                ' area keeps `GradientStyleEnum.None` and `HatchStyleEnum.None`.
                                If .Gradient >= 0 AndAlso .Gradient <= 10 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(.Gradient, GradientStyleEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.None
                                If .Hatch >= -1 AndAlso .Hatch <= 52 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = CType(.Hatch, HatchStyleEnum)

                            End With

                        End If

                        ' Plot Area Bar

                        If Not (.CPGraph2DPlotArea.CPGraph2DPlotAreaBar Is Nothing) Then

                            ' Bar settings always go to `Group0`, whatever chart type that group
                            ' currently has.
                            With .CPGraph2DPlotArea.CPGraph2DPlotAreaBar

                                ' Appearance codes 0–3 are cast to `BarAppearanceEnum`. Anything
                                ' else leaves `Flat`.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.Appearance = BarAppearanceEnum.Flat
                                If .Appearance >= 0 AndAlso .Appearance <= 3 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.Appearance = CType(.Appearance, BarAppearanceEnum)

                                ' The defaults 0 and 85 are written first. Each value from the
                                ' settings then replaces its default only when it lies in 0–100.
                                ' For example, an overlap of 30 with a width of 120 ends as
                                ' overlap 30 and width 85.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.ClusterOverlap = 0
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.ClusterWidth = 85
                                If .ClusterOverlap >= 0 AndAlso .ClusterOverlap <= 100 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.ClusterOverlap = .ClusterOverlap
                                If .ClusterWidth >= 0 AndAlso .ClusterWidth <= 100 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.ClusterWidth = .ClusterWidth

                                ' `MultiRow` is copied without any check.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Bar.MultiRow = .Multirow

                            End With

                        End If

                        ' Plot Area Pie

                        If Not (.CPGraph2DPlotArea.CPGraph2DPlotAreaPie Is Nothing) Then

                            ' Pie settings go to `Group0` as well. Each value is first reset to 0
                            ' and then replaced only if it is in range.
                            With .CPGraph2DPlotArea.CPGraph2DPlotAreaPie

                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.InnerRadius = 0
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.OtherOffset = 0
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.Start = 0

                                ' `InnerRadius` and `Offset` (written to `OtherOffset`) must be
                                ' 0–100, while `Start` must be 0–66. For example, a start of 90
                                ' leaves `Start` at 0.
                                If .InnerRadius >= 0 AndAlso .InnerRadius <= 100 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.InnerRadius = .InnerRadius
                                If .Offset >= 0 AndAlso .Offset <= 100 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.OtherOffset = .Offset
                                If .Start >= 0 AndAlso .Start <= 66 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Pie.Start = .Start

                            End With

                        End If

                        ' Plot Area Fill Style

                        If Not (.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle Is Nothing) Then

                            ' The 0–255 test guarantees that the `CByte` conversion below cannot
                            ' overflow. A value such as 300 skips the loop, and every series keeps
                            ' its current alpha.
                            If .CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Alpha >= 0 AndAlso .CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Alpha <= 255 Then

                                ' The alpha is applied only to series that already exist in
                                ' `Group0`. Series added after this call do not receive it.
                                If Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData Is Nothing) AndAlso _
                                   Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList Is Nothing) Then

                                    ' Each series in `Group0` gets the same fill alpha. `Group1`
                                    ' is not touched.
                                    For Each oSeries As ChartDataSeries In Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList

                                        oSeries.FillStyle.Alpha = CByte(.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Alpha)

                                    Next

                                End If

                            End If

                            ' `Boxed` is applied whenever the fill-style settings exist, even when
                            ' the alpha was rejected above.
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.Boxed = .CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Boxed

                        End If

                    End If

                    ' Chart Header

                    If Not (.CPGraph2DHeader Is Nothing) Then

                        ' Style

                        If Not (.CPGraph2DHeader.CPGraph2DStyle Is Nothing) Then

                            ' The header style follows the same copy rules and code ranges as the
                            ' chart and chart-area styles, applied to `Header.Style`.
                            With .CPGraph2DHeader.CPGraph2DStyle

                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.BackColor = .BackColor1
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.BackColor2 = .BackColor2

                                ' Font :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Font = .Font

                                ' Font Color :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.ForeColor = .ForeColor

                                ' Border :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Border.BorderStyle = BorderStyleEnum.None
                                ' A rejected border, gradient, hatch, alignment or rotation code
                                ' keeps the default set on the line just before it.
                                If .BorderStyle >= 0 AndAlso .BorderStyle <= 11 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Border.BorderStyle = CType(.BorderStyle, BorderStyleEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Border.Color = .BorderColor
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Border.Thickness = .BorderWidth

                                ' Fill Effects :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.GradientStyle = GradientStyleEnum.None
                                If .Gradient >= 0 AndAlso .Gradient <= 10 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.GradientStyle = CType(.Gradient, GradientStyleEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.HatchStyle = HatchStyleEnum.None
                                If .Hatch >= -1 AndAlso .Hatch <= 52 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.HatchStyle = CType(.Hatch, HatchStyleEnum)

                                ' Alignment :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.HorizontalAlignment = AlignHorzEnum.Near
                                If .Horizontal >= 0 AndAlso .Horizontal <= 4 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.HorizontalAlignment = CType(.Horizontal, AlignHorzEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.VerticalAlignment = AlignVertEnum.Center
                                If .Vertical >= 0 AndAlso .Vertical <= 2 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.VerticalAlignment = CType(.Vertical, AlignVertEnum)

                                ' Rotation:
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Rotation = RotationEnum.Rotate0
                                If .Rotation >= 0 AndAlso .Rotation <= 3 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Rotation = CType(.Rotation, RotationEnum)

                            End With

                        End If

                        ' Title

                        If Not (.CPGraph2DHeader.CPGraph2DTitle Is Nothing) Then

                            ' Title settings control the header's visibility, its position and its
                            ' text.
                            With .CPGraph2DHeader.CPGraph2DTitle

                                ' `Enabled` directly shows or hides the header.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible = .Enabled

                                ' Defaults to `West`. Codes 0–3 map to `North`, `South`, `West`
                                ' and `East` in that order. Any other code, such as 7, stays
                                ' `West`.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = CompassEnum.West
                                Select Case .Compass

                                    Case 0
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = CompassEnum.North
                                    Case 1
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = CompassEnum.South
                                    Case 2
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = CompassEnum.West
                                    Case 3
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = CompassEnum.East

                                End Select

                                ' The title text is copied unchanged, including an empty string.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Text = .Title

                            End With

                        End If

                    End If

                    ' Chart Footer

                    If Not (.CPGraph2DFooter Is Nothing) Then

                        ' Style

                        If Not (.CPGraph2DFooter.CPGraph2DStyle Is Nothing) Then

                            ' The footer style uses the same copy rules and ranges as the header,
                            ' applied to `Footer.Style`.
                            With .CPGraph2DFooter.CPGraph2DStyle

                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.BackColor = .BackColor1
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.BackColor2 = .BackColor2

                                ' Font :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Font = .Font

                                ' Font Color :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.ForeColor = .ForeColor

                                ' Border :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Border.BorderStyle = BorderStyleEnum.None
                                ' Out-of-range border, fill, alignment and rotation codes leave
                                ' the defaults set just before each check.
                                If .BorderStyle >= 0 AndAlso .BorderStyle <= 11 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Border.BorderStyle = CType(.BorderStyle, BorderStyleEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Border.Color = .BorderColor
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Border.Thickness = .BorderWidth

                                ' Fill Effects :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.GradientStyle = GradientStyleEnum.None
                                If .Gradient >= 0 AndAlso .Gradient <= 10 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.GradientStyle = CType(.Gradient, GradientStyleEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.HatchStyle = HatchStyleEnum.None
                                If .Hatch >= -1 AndAlso .Hatch <= 52 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.HatchStyle = CType(.Hatch, HatchStyleEnum)

                                ' Alignment :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.HorizontalAlignment = AlignHorzEnum.Near
                                If .Horizontal >= 0 AndAlso .Horizontal <= 4 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.HorizontalAlignment = CType(.Horizontal, AlignHorzEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.VerticalAlignment = AlignVertEnum.Center
                                If .Vertical >= 0 AndAlso .Vertical <= 2 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.VerticalAlignment = CType(.Vertical, AlignVertEnum)

                                ' Rotation:
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Rotation = RotationEnum.Rotate0
                                If .Rotation >= 0 AndAlso .Rotation <= 3 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Rotation = CType(.Rotation, RotationEnum)

                            End With

                        End If

                        ' Title

                        If Not (.CPGraph2DFooter.CPGraph2DTitle Is Nothing) Then

                            ' The footer title follows the header logic exactly: visibility from
                            ' `Enabled`, position codes 0–3, and the text.
                            With .CPGraph2DFooter.CPGraph2DTitle

                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible = .Enabled

                                ' Codes 0–3 map to `North`, `South`, `West` and `East`. Anything
                                ' else leaves the `West` default.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = CompassEnum.West
                                Select Case .Compass

                                    Case 0
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = CompassEnum.North
                                    Case 1
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = CompassEnum.South
                                    Case 2
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = CompassEnum.West
                                    Case 3
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = CompassEnum.East

                                End Select

                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text = .Title

                            End With

                        End If

                    End If

                    ' Chart Label

                    If Not (.CPGraph2DChartLabel Is Nothing) Then

                        ' CPGraph2DChartLabel : Style

                        If Not (.CPGraph2DChartLabel.CPGraph2DStyle Is Nothing) Then

                            ' The label style is written to `ChartLabels.DefaultLabelStyle` with
                            ' the same code ranges used for the other styles.
                            With .CPGraph2DChartLabel.CPGraph2DStyle

                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.BackColor = .BackColor1
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.BackColor2 = .BackColor2

                                ' Font :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Font = .Font

                                ' Font Color :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.ForeColor = .ForeColor

                                ' Border :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Border.BorderStyle = BorderStyleEnum.None
                                ' Rejected codes keep the default written on the preceding line,
                                ' as in the other style sections.
                                If .BorderStyle >= 0 AndAlso .BorderStyle <= 11 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Border.BorderStyle = CType(.BorderStyle, BorderStyleEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Border.Color = .BorderColor
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Border.Thickness = .BorderWidth

                                ' Fill Effects :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.GradientStyle = GradientStyleEnum.None
                                If .Gradient >= 0 AndAlso .Gradient <= 10 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.GradientStyle = CType(.Gradient, GradientStyleEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.HatchStyle = HatchStyleEnum.None
                                If .Hatch >= -1 AndAlso .Hatch <= 52 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.HatchStyle = CType(.Hatch, HatchStyleEnum)

                                ' Alignment :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.HorizontalAlignment = AlignHorzEnum.Near
                                If .Horizontal >= 0 AndAlso .Horizontal <= 4 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.HorizontalAlignment = CType(.Horizontal, AlignHorzEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.VerticalAlignment = AlignVertEnum.Center
                                If .Vertical >= 0 AndAlso .Vertical <= 2 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.VerticalAlignment = CType(.Vertical, AlignVertEnum)

                                ' Rotation:
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Rotation = RotationEnum.Rotate0
                                If .Rotation >= 0 AndAlso .Rotation <= 3 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle.Rotation = CType(.Rotation, RotationEnum)

                            End With

                        End If

                        ' CPGraph2DChartLabel : Collection Label

                        If Not (.CPGraph2DChartLabel.CPGraph2DLabelProperty Is Nothing) AndAlso Me.mvarIQueryGraph2DStyle.ShowDataValues = True Then

                            ' This block runs only when data values are shown. It decides whether
                            ' the stored `Connected` flag is pushed onto the chart's existing
                            ' labels.
                            With .CPGraph2DChartLabel.CPGraph2DLabelProperty

                                ' `flg` stays True only if `Compass` is 10, `Connected` is True
                                ' and `Offset` is 10. Any other combination sets it False, and the
                                ' labels are then updated below.
                                Dim flg As Boolean = True

                                If flg = True Then

                                    ' A stored `Compass` of 10 is rewritten in the settings object
                                    ' itself. It becomes 9 for Bar, Area and Radar charts and 0
                                    ' for other types. For example, 10 on a Bar chart becomes 9,
                                    ' while 10 on a Line chart becomes 0.
                                    flg = (.Compass = 10)

                                    If flg = True Then

                                        ' This test reads `Group0.ChartType` as it stands at the
                                        ' time of the call, so the chart type must already be set
                                        ' for the right compass to be chosen.
                                        If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Bar Or _
                                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Area Or _
                                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Radar Then
                                            ' Inside-End
                                            .Compass = 9
                                        Else
                                            ' Default
                                            .Compass = 0
                                        End If

                                    End If

                                End If


                                ' This is evaluated only if `Compass` was 10. A disconnected
                                ' setting forces `flg` to False.
                                If flg = True Then
                                    flg = .Connected
                                End If

                                ' The last condition for skipping the label update is an `Offset`
                                ' of 10. For example, a `Compass` of 10 with `Connected` True and
                                ' an `Offset` of 5 still updates the labels.
                                If flg = True Then
                                    flg = (.Offset = 10)
                                End If

                                ' When `flg` is False, the labels' `Connected` flag is
                                ' synchronised with the settings.
                                If flg = False Then

                                    ' This inner `Try` isolates the label loop. A failure here, or
                                    ' an `Exit Try` on missing labels, still lets the legend and
                                    ' visual-effects sections run.
                                    Try

                                        ' `Exit Try` jumps past the loops when there are no labels
                                        ' to update: a Nothing `ChartLabels`, a Nothing collection
                                        ' or a count of 0.
                                        If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing Then Exit Try

                                        If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing Then Exit Try
                                        If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count <= 0 Then Exit Try

                                        ' For Bar charts, labels are treated differently depending
                                        ' on the chart group they are attached to.
                                        If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Item(0).ChartType = Chart2DTypeEnum.Bar Then

                                            For Each oLable As Label In Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection

                                                ' Labels attached to group index 1 are always
                                                ' disconnected on Bar charts, whatever the settings
                                                ' say.
                                                If oLable.AttachMethodData.GroupIndex = 1 Then

                                                    oLable.Connected = False

                                                Else

                                                    ' All other labels on a Bar chart take the stored
                                                    ' `Connected` value.
                                                    oLable.Connected = .Connected

                                                End If

                                            Next

                                        Else

                                            ' For every non-Bar chart type, each label takes the
                                            ' stored `Connected` value without exception.
                                            For Each oLable As Label In Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection

                                                oLable.Connected = .Connected

                                            Next

                                        End If

                                    Catch oEx As Exception

                                    End Try

                                End If

                            End With

                        End If

                    End If

                    ' Chart Legend

                    If Not (.CPGraph2DLegend Is Nothing) Then

                        ' Style

                        If Not (.CPGraph2DLegend.CPGraph2DStyle Is Nothing) Then

                            ' The legend style is copied with the same rules and ranges as the
                            ' other styles, applied to `Legend.Style`.
                            With .CPGraph2DLegend.CPGraph2DStyle

                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.BackColor = .BackColor1
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.BackColor2 = .BackColor2

                                ' Font :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Font = .Font

                                ' Font Color :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.ForeColor = .ForeColor

                                ' Border :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Border.BorderStyle = BorderStyleEnum.None
                                If .BorderStyle >= 0 AndAlso .BorderStyle <= 11 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Border.BorderStyle = CType(.BorderStyle, BorderStyleEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Border.Color = .BorderColor
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Border.Thickness = .BorderWidth

                                ' Fill Effects :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.GradientStyle = GradientStyleEnum.None
                                If .Gradient >= 0 AndAlso .Gradient <= 10 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.GradientStyle = CType(.Gradient, GradientStyleEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.HatchStyle = HatchStyleEnum.None
                                If .Hatch >= -1 AndAlso .Hatch <= 52 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.HatchStyle = CType(.Hatch, HatchStyleEnum)

                                ' Alignment :
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.HorizontalAlignment = AlignHorzEnum.Near
                                If .Horizontal >= 0 AndAlso .Horizontal <= 4 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.HorizontalAlignment = CType(.Horizontal, AlignHorzEnum)
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.VerticalAlignment = AlignVertEnum.Center
                                If .Vertical >= 0 AndAlso .Vertical <= 2 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.VerticalAlignment = CType(.Vertical, AlignVertEnum)

                                ' Rotation:
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Rotation = RotationEnum.Rotate0
                                If .Rotation >= 0 AndAlso .Rotation <= 3 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style.Rotation = CType(.Rotation, RotationEnum)

                            End With

                        End If

                        ' CPGraph2DLegendProperty

                        If Not (.CPGraph2DLegend.CPGraph2DLegendProperty Is Nothing) Then

                            ' Legend placement: visibility, position, orientation and reversal.
                            With .CPGraph2DLegend.CPGraph2DLegendProperty

                                ' `Enabled` directly shows or hides the legend.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Visible = .Enabled

                                ' Position codes 0–3 map to `North`, `South`, `West` and `East`.
                                ' Any other code leaves the `West` default.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = CompassEnum.West
                                Select Case .Compass

                                    Case 0
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = CompassEnum.North
                                    Case 1
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = CompassEnum.South
                                    Case 2
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = CompassEnum.West
                                    Case 3
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = CompassEnum.East

                                End Select

                                ' Codes 0–2 map to `Auto`, `Horizontal` and `Vertical`. Codes 3
                                ' and 4 are cast as numbers straight to `LegendOrientationEnum`.
                                ' Any other code, such as 5, stays `Auto`.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = LegendOrientationEnum.Auto
                                Select Case .Orientation

                                    Case 0
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = LegendOrientationEnum.Auto
                                    Case 1
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = LegendOrientationEnum.Horizontal
                                    Case 2
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = LegendOrientationEnum.Vertical
                                    Case 3
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = CType(3, LegendOrientationEnum)
                                    Case 4
                                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = CType(4, LegendOrientationEnum)

                                End Select

                                ' `Reversed` is copied unchanged.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Reversed = .Reversed

                            End With

                        End If

                    End If

                    ' 3D Visual Effects

                    If Not (.CPGraph2DVisualEffects Is Nothing) Then

                        ' Only the first visual-effects style, `Styles(0)`, is configured. Every
                        ' numeric value from the settings is copied without a range check.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled = .CPGraph2DVisualEffects.Enabled

                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Brightness = .CPGraph2DVisualEffects.Brightness
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Saturation = .CPGraph2DVisualEffects.Saturation
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.HueShift = .CPGraph2DVisualEffects.HueShift

                        ' `Angle` and `Rounding` are converted to `Single` to match the control's
                        ' properties. The other values are assigned as they are.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Angle = CType(.CPGraph2DVisualEffects.Angle, Single)

                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Rounding = CType(.CPGraph2DVisualEffects.Rounding, Single)
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Width = .CPGraph2DVisualEffects.Width

                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Focus = .CPGraph2DVisualEffects.Focus
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Intensity = .CPGraph2DVisualEffects.Intensity
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Scale = .CPGraph2DVisualEffects.Scale
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shift = .CPGraph2DVisualEffects.Shift
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Size = .CPGraph2DVisualEffects.Size

                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Offset = .CPGraph2DVisualEffects.Offset
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Transparency = .CPGraph2DVisualEffects.Transparency
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Soft = .CPGraph2DVisualEffects.Soft

                        ' `Light.Gradient` is reset to `None` before the `Select Case` below, so
                        ' gradient codes other than 0–2 end as `None`.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient = LightGradientEnum.None

                        ' These two values are fixed here regardless of the saved settings:
                        ' scaling is always on, with an effect of 0.25.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Scalable = True
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).ScaleEffect = 0.25F

                        ' Codes 0, 1 and 2 give `None`, `Linear` and `Radial`. For example, a
                        ' stored 3 leaves `None`.
                        Select Case .CPGraph2DVisualEffects.Gradient

                            Case 0
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient = LightGradientEnum.None
                            Case 1
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient = LightGradientEnum.Linear
                            Case 2
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient = LightGradientEnum.Radial

                        End Select

                        ' Shape defaults to `Circular`. Codes 0, 1 and 2 give `Circular`, `Oval`
                        ' and `Square`, and any other code stays `Circular`.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape = LightShapeEnum.Circular
                        Select Case .CPGraph2DVisualEffects.Shape

                            Case 0
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape = LightShapeEnum.Circular
                            Case 1
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape = LightShapeEnum.Oval
                            Case 2
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape = LightShapeEnum.Square

                        End Select

                    End If

                End With

            Catch oEx As Exception

            End Try

        End Sub

#End Region

    End Class

End Namespace
