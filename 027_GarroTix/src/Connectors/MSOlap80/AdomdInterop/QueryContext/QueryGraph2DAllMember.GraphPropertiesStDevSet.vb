' Rebuilds the chart as an XY scatter plot with two shaded bands around one measure's average: one
' band StDev below it and one StDev above it. The single routine first clears alarm zones and
' labels and copies the display settings from mvarIQueryGraph2DStyle onto Chart2DControl. It then
' may call AdjustPieChart and tries to load saved settings from file. After that it forces
' symbol-only series, full grid lines and an unstacked XY plot, which overrides whatever the file
' load set. The band centre comes from the first QueryMeasuresInMDX entry whose caption matches
' GraphName, ignoring case, and any exception is shown in a message box instead of being passed
' on.
Option Explicit On
Option Strict On
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1Chart
Imports System.Windows.Forms
Imports System.Drawing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution.Errors
Imports GarroTix.Controls
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Grid
Imports GarroTix.Common
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryGraph2DAllMember
    Inherits BaseObject

#Region " Graph Properties begin "
#Region " Property Setters begin "


#Region " Why do 30 STDEVd "
    ''' <summary>
    ''' Order matters: the style copy and file load run first, and the forced settings near the end
    ''' overwrite them. The method needs group 0 with at least one series, and group 1 when
    ''' IsPairMeasure is False; otherwise the indexing throws and the catch reports it.
    ''' </summary>
    Private Sub SetGraphProperties_StDevSet()
        Dim iIndex As Integer

        Dim ileftPoint As Double
        Dim iRightPoint As Double
        Dim iAverge As Double

        Dim iPoint As Double
        Dim iCount1 As Integer
        Dim iCount As Integer

        Dim minY As Double
        Dim Maxy As Double

        Dim alarmZoneYes As AlarmZone
        Dim alarmZoneMore As AlarmZone
        Dim alarmZoneLess As AlarmZone
        Dim alarmZoneNo As AlarmZone
        Dim queryMeasure As QueryMeasure

        Try

            ' Both checks guard the Clear, so a chart without a plot area or zone collection is
            ' skipped here; the zones are cleared again, unguarded, just before the new bands are
            ' added.
            If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then
                If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones Is Nothing Then
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Clear()
                End If
            End If

            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
            SetChartInteraction()

            If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing Then
                If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing Then
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                End If
            End If

            If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot Then
                ' Stacked series get no highlighting, while unstacked ones get activation mode 3
                ' and plot element 0, cast straight from integers.
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked Then
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = C1.Win.C1Chart.HighlightActivationEnum.None
                Else
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = CType(3, C1.Win.C1Chart.HighlightActivationEnum)
                End If
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = CType(0, C1.Win.C1Chart.PlotElementEnum)

            Else
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = CType(3, C1.Win.C1Chart.HighlightActivationEnum)
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = CType(1, C1.Win.C1Chart.PlotElementEnum)
            End If

            ' Unless the graph is a measure pair, the second chart group's series are emptied, so
            ' only group 0 carries data.
            If IsPairMeasure = False Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
            End If

            ' Colours are copied only when a colour schema exists; otherwise the control keeps its
            ' current colours.
            If Not mvarIQueryGraph2DStyle.QueryGraphColorSchema Is Nothing Then
                mvarIQueryGraph2DStyle.Chart2DControl.BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.BackgroundColor
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.PlotAreaColor
            End If

            mvarIQueryGraph2DStyle.Chart2DControl.Legend.Visible = mvarIQueryGraph2DStyle.ShowLegend
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Inverted = mvarIQueryGraph2DStyle.ShowInverted
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ShowOutline = mvarIQueryGraph2DStyle.ShowOutline
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = mvarIQueryGraph2DStyle.ShowStacked

            ' Grid visibility copied here is forced on again after the file settings load.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed = mvarIQueryGraph2DStyle.AxisXReversed
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible = mvarIQueryGraph2DStyle.AxisXVisible

            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed = mvarIQueryGraph2DStyle.AxisYReversed
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible = mvarIQueryGraph2DStyle.AxisYVisible


            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Use3D = mvarIQueryGraph2DStyle.Show3D
            ' With 3D off, depth, elevation and rotation are zeroed, but shading keeps its
            ' previous value.
            If mvarIQueryGraph2DStyle.Show3D Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = mvarIQueryGraph2DStyle.Show3DDepth
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = mvarIQueryGraph2DStyle.Show3DElevation
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = mvarIQueryGraph2DStyle.Show3DRotation
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Shading = mvarIQueryGraph2DStyle.Show3DShading
            Else
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = 0
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = 0
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = 0
            End If


            ' iCount is the number of series in group 0 and iCount1 the point count of the first
            ' series, which the thresholds below treat as the size of every series; an empty
            ' series list makes this line throw.
            iCount = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count()
            iCount1 = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).PointData.Length

            ' AdjustPieChart runs only for small or stacked data. For unstacked data, 60 series of
            ' 20 points pass the first test and skip it, and 10 series of 40 points give 400 > 300
            ' and jump past it. 10 series of 20 points give 200 and it runs, as do 60 series of 5
            ' points, since 300 is not above 300.
            If iCount > 50 And iCount1 > 10 And Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then

            Else
                If iCount * iCount1 > 300 And Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then
                    GoTo initfromfile
                End If

                AdjustPieChart()
            End If

initfromfile:

            ' The loader is chosen by the chart type at this point, and any load failure is
            ' swallowed so the rest of the setup still runs.
            Try
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie Then
                    SetGraph2DPropertiesFromFile_MeasurePair()
                Else
                    SetGraph2DPropertiesFromFile()
                End If

            Catch ex As Exception

            End Try

            ' Each of the iCount series in group 0 gets size 8 symbols with a black outline of
            ' width 1 and a line of thickness 0.
            For iIndex = 0 To iCount - 1

                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(iIndex).LineStyle.Thickness = 0
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(iIndex).LineStyle.Pattern = CType(5, C1.Win.C1Chart.LinePatternEnum)

                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(iIndex).SymbolStyle.OutlineColor = Color.Black

                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(iIndex).SymbolStyle.Size = 8
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(iIndex).SymbolStyle.OutlineWidth = 1

            Next

            ' Grids are switched on regardless of GridLinesAxisX and GridLinesAxisY, overriding
            ' both the style and any file settings.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = True
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = True
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = True
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = True

            ' Existing trend lines are removed, leaving only the points and the bands.
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Count > 0 Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Clear()
            End If

            ' Type and stacking are reset after the file load, so the bands always sit on an
            ' unstacked XY plot whatever the saved settings held.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False

            alarmZoneYes = New AlarmZone
            alarmZoneMore = New AlarmZone
            alarmZoneLess = New AlarmZone
            alarmZoneNo = New AlarmZone


            ' The horizontal extents of the bands come from the X axis range as it stands after
            ' the file settings were applied.
            ileftPoint = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Min
            iRightPoint = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Max
            iAverge = (ileftPoint + iRightPoint) / 2

            minY = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Min
            Maxy = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max

            ' If no caption matches GraphName, iPoint stays 0 and both bands are centred on zero.
            iPoint = 0

            For Each queryMeasure In QueryMeasuresInMDX
                If queryMeasure.MeasureCaption.ToUpper = Me.GraphName.ToUpper Then
                    iPoint = queryMeasure.MeasureAverageValue
                    Exit For
                End If

            Next


            ' Example: an average of 50 and a StDev of 10 give this band from 40 to 50 and the
            ' next one from 50 to 60, each spanning the full X range.
            alarmZoneNo.BackColor = Color.SeaShell
            alarmZoneNo.FarExtent = iRightPoint
            alarmZoneNo.NearExtent = ileftPoint
            alarmZoneNo.LowerExtent = iPoint - StDev
            alarmZoneNo.UpperExtent = iPoint

            alarmZoneNo.Visible = True


            alarmZoneYes.BackColor = Color.LightYellow
            alarmZoneYes.FarExtent = iRightPoint
            alarmZoneYes.NearExtent = ileftPoint
            alarmZoneYes.LowerExtent = iPoint
            alarmZoneYes.UpperExtent = iPoint + StDev
            alarmZoneYes.Visible = True

            ' This second Clear ensures that only these two zones remain, even if the file load
            ' added zones.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Clear()
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Add(alarmZoneNo)

            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Add(alarmZoneYes)

            ' Only a negative Y minimum moves the origin: for a Y axis from -20 to 80 the origin
            ' becomes -20, while a minimum of 0 or more leaves the origin as it was.
            If minY < 0 Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Origin = minY
            End If

        Catch ex As Exception
            ' The message shows a fixed prefix followed by the exception text, and whatever setup
            ' came after the failing step is left undone.
            MessageBox.Show("PUKO" & Environment.NewLine & ex.Message)
        End Try
    End Sub

#End Region

#End Region
#End Region
End Class
End Namespace
