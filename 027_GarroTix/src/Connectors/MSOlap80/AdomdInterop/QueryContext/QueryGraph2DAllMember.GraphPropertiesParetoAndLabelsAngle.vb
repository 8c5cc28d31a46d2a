' Applies display settings from mvarIQueryGraph2DStyle to its C1Chart 2D control. SetLabelsAngle
' turns Labels_angle into a label rotation and applies it to labels attached to chart group 0.
' SetGraphProperties_Pareto clears old alarm zones, labels and trends and copies colours, axis,
' grid and 3D options onto the chart. It then makes group 0 an XY, bar or area chart and draws
' group 1 as an unstacked XY plot against a right-hand Y2 axis. Both methods catch every exception
' and show it in a message box instead of passing it to the caller.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports System.Drawing.Color
Imports GarroTix.WinForms

Imports C1.Win.C1Chart
Imports GarroTix.CP3.Expressions
Imports GarroTix.CP3

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryGraph2DAllMember
    Inherits BaseObject

    Private Sub SetLabelsAngle()

        Try

            Dim numseries As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count
            ' With an empty series list the point count stays 0. The Catch below reports other
            ' failures in a message box instead of passing them to the caller.
            Dim numPoints As Integer = 0
            If numseries > 0 Then numPoints = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).PointData.Length

            ' Only exact values of 90, 180 and 270 change the rotation; any other angle, such as
            ' 45 or -90, leaves Rotate0.
            Dim rotation As RotationEnum = RotationEnum.Rotate0
            If Labels_angle = 90 Then
                rotation = RotationEnum.Rotate90
            ElseIf Labels_angle = 180 Then
                rotation = RotationEnum.Rotate180
            ElseIf Labels_angle = 270 Then
                rotation = RotationEnum.Rotate270
            End If


            If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing AndAlso _
               Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing AndAlso _
                mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then
                Dim lab As C1.Win.C1Chart.Label
                For Each lab In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                    ' Labels without attach data, or attached to another group such as group 1,
                    ' keep their current rotation.
                    If Not lab.AttachMethodData Is Nothing AndAlso lab.AttachMethodData.GroupIndex = 0 Then
                        lab.Style.Rotation = rotation
                    End If
                Next


            End If


        Catch ex As Exception
            MessageBox.Show("Set Labels angle" & vbCrLf & ex.Message)
        End Try
    End Sub
    Private Sub SetGraphProperties_Pareto()

        Try
            With mvarIQueryGraph2DStyle
                ' Alarm zones from an earlier configuration of this chart are removed before the
                ' new settings go on.
                If Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing AndAlso _
                       Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones Is Nothing Then
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Clear()
                End If

                .Chart2DControl.ChartGroups(0).ChartType = .GraphType

                'SET Graph Interaction property
                Me.SetChartInteraction()

                If Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing AndAlso _
                      Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing Then
                    ' This also removes any labels SetLabelsAngle has already rotated, so labels
                    ' added after this point need their rotation applied again.
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                End If


                ' For an XY plot, Stacked still holds the group's previous value here, because
                ' ShowStacked is only copied onto it further down. A stacked XY plot gets no
                ' highlighting, while an unstacked one highlights single points.
                If .Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot Then
                    If .Chart2DControl.ChartGroups(0).Stacked = True Then
                        .Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = HighlightActivationEnum.None
                    Else
                        .Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = HighlightActivationEnum.MouseMove
                    End If

                    .Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = PlotElementEnum.Points
                Else
                    .Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = HighlightActivationEnum.MouseMove
                    .Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = PlotElementEnum.Series
                End If

                ' With no colour schema, the control and plot area keep whatever background
                ' colours they already had.
                If Not .QueryGraphColorSchema Is Nothing Then
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.BackColor = .QueryGraphColorSchema.BackgroundColor
                    .Chart2DControl.ChartArea.PlotArea.BackColor = .QueryGraphColorSchema.PlotAreaColor
                End If


                .Chart2DControl.Legend.Visible = .ShowLegend
                .Chart2DControl.ChartArea.Inverted = .ShowInverted
                .Chart2DControl.ChartGroups(0).ShowOutline = .ShowOutline
                .Chart2DControl.ChartGroups(0).Stacked = .ShowStacked

                ' The Y axis maximum comes from mvarStackedMaxY or mvarMaxY, depending on
                ' ShowStacked.
                If .ShowStacked Then
                    .Chart2DControl.ChartArea.AxisY.Max = Me.mvarStackedMaxY
                Else
                    .Chart2DControl.ChartArea.AxisY.Max = Me.mvarMaxY
                End If

                .Chart2DControl.ChartArea.AxisX.GridMajor.Visible = .GridLinesAxisX
                .Chart2DControl.ChartArea.AxisX.GridMinor.Visible = .GridLinesAxisX
                .Chart2DControl.ChartArea.AxisX.Reversed = .AxisXReversed
                .Chart2DControl.ChartArea.AxisX.Visible = .AxisXVisible


                .Chart2DControl.ChartArea.AxisY.GridMajor.Visible = .GridLinesAxisY
                .Chart2DControl.ChartArea.AxisY.GridMinor.Visible = .GridLinesAxisY
                .Chart2DControl.ChartArea.AxisY.Reversed = .AxisYReversed
                .Chart2DControl.ChartArea.AxisY.Visible = .AxisYVisible

                .Chart2DControl.ChartGroups(0).Use3D = .Show3D
                If .Show3D Then
                    .Chart2DControl.ChartArea.PlotArea.View3D.Depth = .Show3DDepth
                    .Chart2DControl.ChartArea.PlotArea.View3D.Elevation = .Show3DElevation
                    .Chart2DControl.ChartArea.PlotArea.View3D.Rotation = .Show3DRotation
                    .Chart2DControl.ChartArea.PlotArea.View3D.Shading = .Show3DShading
                Else
                    ' Turning 3D off zeroes depth, elevation and rotation but leaves Shading as it
                    ' was.
                    .Chart2DControl.ChartArea.PlotArea.View3D.Depth = 0
                    .Chart2DControl.ChartArea.PlotArea.View3D.Elevation = 0
                    .Chart2DControl.ChartArea.PlotArea.View3D.Rotation = 0
                End If

                Dim numseries As Integer = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count
                ' SeriesList(0) is read without a count check. With an empty series list this
                ' throws, the Catch shows the message, and none of the later settings are applied.
                Dim numPoints As Integer = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).PointData.Length
                ' AdjustPieChart runs only when neither size test matches. An unstacked 60 series
                ' by 20 points takes the first branch and 20 by 20 (400 > 300) takes the second,
                ' so neither adjusts. An unstacked 10 by 20 (200), or any stacked group 0, does
                ' call AdjustPieChart.
                If numseries > 50 AndAlso numPoints > 10 AndAlso Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked) Then


                ElseIf (numseries * numPoints > 300) AndAlso Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked) Then

                Else
                    AdjustPieChart()
                End If

                If True Then
                    ' Any group 0 type other than XYPlot, Bar or Area is replaced by Bar before
                    ' SetGraph2DPropertiesFromFile_MeasurePair runs.
                    If (.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot _
                                    Or .Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar _
                                    Or .Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area) Then
                    Else
                        .Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
                    End If
                    Me.SetGraph2DPropertiesFromFile_MeasurePair()
                End If

                If True Then

                    ' Group 1 is plotted against AxisY2 placed on the east side. Both groups are
                    ' then set unstacked, which overrides the ShowStacked value applied above.
                    .Chart2DControl.ChartGroups(1).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
                    .Chart2DControl.ChartGroups(1).Visible = True
                    .Chart2DControl.ChartArea.AxisY2.Compass = C1.Win.C1Chart.CompassEnum.East
                    .Chart2DControl.ChartArea.AxisY2.Visible = True
                    .Chart2DControl.ChartGroups(0).Stacked = False
                    .Chart2DControl.ChartGroups(1).Stacked = False

                    .Chart2DControl.ChartGroups.Group1.ShowOutline = True

                    ' Group 1 must already hold at least one series; otherwise this line throws
                    ' into the Catch.
                    .Chart2DControl.ChartGroups(1).ChartData.SeriesList(0).LineStyle.Thickness = 2
                    ' The type check is repeated after SetGraph2DPropertiesFromFile_MeasurePair,
                    ' so group 0 again ends up as XYPlot, Bar or Area.
                    If (.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot _
                            Or .Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar _
                            Or .Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area) Then
                    Else
                        .Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
                    End If

                End If

                ' Trend lines left on group 0 from a previous configuration are removed.
                If (.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Count > 0) Then
                    .Chart2DControl.ChartGroups(0).ChartData.TrendsList.Clear()
                End If



                If IfStacked Then
                    .Chart2DControl.ChartGroups(0).Stacked = False
                End If

                ' The first series of group 1 is drawn but gets no legend entry.
                .Chart2DControl.ChartGroups(1).ChartData.SeriesList(0).LegendEntry = False

            End With
        Catch ex As Exception
            MessageBox.Show("PUKO" & Environment.NewLine & ex.Message)
        End Try
    End Sub

End Class
End Namespace
