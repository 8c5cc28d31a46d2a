' Sets up a C1 2D chart so that Group0 plots the query data and Group1 carries a measure shown as
' rotated text labels. The style values are first copied from mvarIQueryGraph2DStyle onto the
' chart. AdjustPieChart then runs unless the data is too large, and the chart type is forced to
' XYPlot, Bar or Area. SetGraph2DPropertiesFromFile_MeasurePair runs next, and a filler series
' with one label per point is then built in Group1. Group1 is restyled so that only its labels
' show, and the background image comes from QueryGraphSviMemberiKojeImam. Every step works on the
' shared chart, so later settings override earlier ones.
#Region "Option statements"

Option Strict On
Option Explicit On 

#End Region

#Region "Imports statements"

Imports C1.Win.C1Chart

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.CP3.Expressions
Imports GarroTix.UI

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution

Imports System.Windows.Forms
Imports System.Drawing


#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject

        ''' <summary>
        ''' Applies the measure-as-label layout to the chart held by mvarIQueryGraph2DStyle, using
        ''' the fields mvarStackedMaxY, mvarMaxY, mvarMaxY_Series1 and mvarDataPoints. It expects
        ''' Group0 and Group1 to each already hold at least one series, because several steps index
        ''' series 0 directly.
        ''' </summary>
        Private Sub SetGraphProperties_MeasureAsLabel()

            Try

                ' Alarm zones from an earlier layout are removed. Each level is checked for
                ' Nothing, so a chart without a plot area or zones is left alone.
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea IsNot Nothing Then
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones IsNot Nothing Then
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Clear()
                    End If
                End If

                ' The style's GraphType is applied first, so the highlight branch below sees it.
                ' The checks further down may still replace it with Bar.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = mvarIQueryGraph2DStyle.GraphType

                SetChartInteraction()


                ' All existing labels are dropped before they are rebuilt. Without this, labels
                ' from an earlier run would pile up next to the new ones.
                If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing Then
                    If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing Then
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                    End If
                End If

                ' Stacked is read here before it is set from ShowStacked, so it holds the chart's
                ' previous value. A stacked XYPlot gets no highlighting and an unstacked one
                ' highlights whole series. Other types highlight series data on markers; XYPlot
                ' highlights on bars.
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.XYPlot Then
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.HighLight.Activation = HighlightActivationEnum.None
                    Else
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.HighLight.Activation = HighlightActivationEnum.SeriesData
                    End If
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.HighLight.PlotElement = PlotElementEnum.Bar
                Else
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.HighLight.Activation = HighlightActivationEnum.SeriesData
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.HighLight.PlotElement = PlotElementEnum.Marker
                End If

                ' With no colour schema, the current back colours are kept.
                If Not mvarIQueryGraph2DStyle.QueryGraphColorSchema Is Nothing Then
                    mvarIQueryGraph2DStyle.Chart2DControl.BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.BackgroundColor
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.PlotAreaColor
                End If

                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Visible = mvarIQueryGraph2DStyle.ShowLegend
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Inverted = mvarIQueryGraph2DStyle.ShowInverted
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ShowOutline = mvarIQueryGraph2DStyle.ShowOutline

                ' This value only lasts until Group0 is forced to stacked further down. Its
                ' lasting effects are the Y-axis maximum chosen below and the size check that
                ' gates AdjustPieChart.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = mvarIQueryGraph2DStyle.ShowStacked

                If mvarIQueryGraph2DStyle.ShowStacked Then
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = mvarStackedMaxY
                Else
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = mvarMaxY
                End If

                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed = mvarIQueryGraph2DStyle.AxisXReversed
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible = mvarIQueryGraph2DStyle.AxisXVisible

                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed = mvarIQueryGraph2DStyle.AxisYReversed
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible = mvarIQueryGraph2DStyle.AxisYVisible

                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Use3D = mvarIQueryGraph2DStyle.Show3D
                ' With 3D off, depth, elevation and rotation are reset to 0, but shading is left
                ' as it was.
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


                Dim IntNoOfSereies As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count
                ' If Group0 has no series, SeriesList(0) throws and the catch below reports it.
                ' The point count of series 0 is used as the point count for every loop below.
                Dim IntNoOfPoints As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).PointData.Length

                ' AdjustPieChart is skipped for unstacked charts that are too large. For example,
                ' 60 series by 12 points is skipped by the first test, and 20 by 20 (400 > 300) by
                ' the second. 10 by 10 (100) runs it, and stacked charts always run it.
                If IntNoOfSereies > 50 AndAlso IntNoOfPoints > 10 AndAlso _
                  Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then
                    '200 Series x 10 Points = 2000 Bars - DO NOT RUN
                ElseIf IntNoOfSereies * IntNoOfPoints > 300 AndAlso _
                  Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then
                Else
                    AdjustPieChart()
                End If


                ' Any type other than XYPlot, Bar or Area becomes Bar. For example, a Pie
                ' GraphType is drawn as bars from here on.
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.XYPlot Or _
                  mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Bar Or _
                  mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Area Then
                Else
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Bar
                End If

                ' The settings loaded here may change the chart type, which is why the type check
                ' is run again after it.
                SetGraph2DPropertiesFromFile_MeasurePair()

                ' Group1 is drawn against a second Y axis on the east side. Later steps change its
                ' type and hide this axis, so only the final settings near the end are seen.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartType = Chart2DTypeEnum.XYPlot
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.Visible = True

                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Compass = CompassEnum.East
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Visible = True
                ' Group0 is stacked whatever ShowStacked says.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.Stacked = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ShowOutline = True

                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(0).LineStyle.Thickness = 2


                ' This repeats the earlier type rule so that it holds after
                ' SetGraph2DPropertiesFromFile_MeasurePair.
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.XYPlot Or _
                  mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Bar Or _
                  mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Area Then
                Else
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Bar
                End If

                ' Trend lines are removed, so none are drawn over the measure layout.
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.TrendsList.Count > 0 Then
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.TrendsList.Clear()
                End If
                ' Group1 is a 100 percent stacked bar group only while the AxisY2 range is read
                ' for the label format below. It is switched back to a plain stacked XYPlot near
                ' the end.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartType = Chart2DTypeEnum.Bar
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.Is100Percent = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.Stacked = True

                ' This loop runs only for index 0. It hides series 0 of Group1 by setting a null
                ' pen, transparent colours and no legend entry, so the measure values do not draw
                ' as marks.
                For i As Integer = 0 To 0
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).LineStyle.Thickness = 3
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).LineStyle.Pattern = LinePatternEnum.NullPen
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).SymbolStyle.OutlineColor = Drawing.Color.Transparent
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).SymbolStyle.Size = 8
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).SymbolStyle.OutlineWidth = 1
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).SymbolStyle.Shape = SymbolShapeEnum.Box
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).LegendEntry = False
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).LineStyle.Color = Drawing.Color.Transparent
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).SymbolStyle.Color = Drawing.Color.Transparent
                Next i

                ' The default label format comes from the AxisY2 range as it stands at this point.
                ' It is used only when no MeasureAsLabelFormat is set.
                Dim sTmp As String = ShortFormatNoZeros(mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Max, mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Min)

                If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count >= 0 Then
                    ' The filler series is added only while Group1 has fewer than two series. This
                    ' means repeated calls reuse it instead of adding a new one each time.
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Count < 2 Then
                        Dim X() As Double
                        Dim Y() As Double
                        ReDim X(mvarDataPoints - 1)
                        ReDim Y(mvarDataPoints - 1)

                        Dim S As C1.Win.C1Chart.ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.AddNewSeries()

                        For i As Integer = 1 To IntNoOfPoints
                            X(i - 1) = i
                        Next

                        For i As Integer = 0 To IntNoOfPoints - 1
                            ' Each filler value tops up the measure to mvarMaxY_Series1. For
                            ' example, a maximum of 100 and a measure of 30 gives 70, so the two
                            ' stacked series always reach 100. The X positions are 1, 2, 3 and so
                            ' on, one per point.
                            Y(i) = mvarMaxY_Series1 - CDbl(mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(0).Y(i))
                        Next

                        S.X.CopyDataIn(X)
                        S.Y.CopyDataIn(Y)
                    End If

                    ' Remove measure labels from group 1
                    For i As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count - 1 To 0 Step -1
                        ' The loop walks backwards so that removing a label does not shift the
                        ' indexes still to be checked. Only labels attached to group 1 are
                        ' removed.
                        If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels(i).AttachMethodData.GroupIndex = 1 Then
                            mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Remove(mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels(i))
                        End If
                    Next i

                    ' Add measure labels label
                    For i As Integer = 0 To IntNoOfPoints - 1
                        Dim MeasureAsLabelValue As Double = 0.0

                        Dim vLabel As C1.Win.C1Chart.Label = mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                        MeasureAsLabelValue = CDbl(mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList(0).Y(i))

                        ' A set MeasureAsLabelFormat takes priority; otherwise the format derived
                        ' from the AxisY2 range is used.
                        If DoWeHaveMeasureAsLabelFormat Then
                            vLabel.Text = MeasureAsLabelValue.ToString(MeasureAsLabelFormat)
                        Else
                            vLabel.Text = MeasureAsLabelValue.ToString(sTmp)
                        End If


                        ' Inverted charts put the label to the west of the point. Otherwise it
                        ' sits south of the point with no offset, rotated 270 degrees.
                        If mvarIQueryGraph2DStyle.ShowInverted Then
                            vLabel.Compass = LabelCompassEnum.West
                        Else
                            vLabel.Compass = LabelCompassEnum.South
                            vLabel.Offset = 0
                            vLabel.Style.Rotation = RotationEnum.Rotated270
                        End If

                        ' Each label is anchored to point i of the filler series (series 1), but
                        ' its text is the measure from series 0. The filler series must therefore
                        ' exist before these labels are drawn.
                        vLabel.AttachMethod = AttachMethodEnum.DataIndex
                        vLabel.AttachMethodData.GroupIndex = 1
                        vLabel.AttachMethodData.SeriesIndex = 1
                        vLabel.AttachMethodData.PointIndex = i
                        vLabel.Visible = True
                    Next i
                End If

                'This is to ovveride the Group0 label
                For i As Integer = 0 To mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count - 1
                    ' Every group 1 label is shown and rotated 270 degrees. This covers inverted
                    ' charts too, which the branch above did not rotate.
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels(i).AttachMethodData.GroupIndex = 1 Then
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels(i).Visible = True
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels(i).Style.Rotation = RotationEnum.Rotated270
                    End If
                Next i

                ' This styles the filler series (index 1) with the same invisible look as series
                ' 0. It stops early if that series is missing.
                For i As Integer = 1 To 1
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Count < 2 Then
                        Exit For
                    End If
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).LineStyle.Thickness = 3
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).LineStyle.Pattern = LinePatternEnum.NullPen
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).SymbolStyle.OutlineColor = Drawing.Color.Transparent
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).SymbolStyle.Size = 8
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).SymbolStyle.OutlineWidth = 1
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).SymbolStyle.Shape = SymbolShapeEnum.Box
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).LegendEntry = False
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).LineStyle.Color = Drawing.Color.Transparent
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(i).SymbolStyle.Color = Drawing.Color.Transparent
                Next i

                ' This is the final state of the groups: both are stacked and visible, and Group1
                ' is a flat, non-100-percent XYPlot. Its series are transparent, so only the
                ' labels show.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.Use3D = False
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartType = Chart2DTypeEnum.XYPlot
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.Stacked = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.Is100Percent = False

                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.Visible = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Visible = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.NoAnnoOverlap = False
                ' The second axis used while building the labels is hidden in the finished chart.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Visible = False 'No Second AxisY


                'This part is for Background
                If Not QueryGraphSviMemberiKojeImam.QueryTResult Is Nothing AndAlso QueryGraphSviMemberiKojeImam.QueryTResult.IsItStilSaSlikom_Graf Then
                    ' The image from QueryTResult wins over QuerySResult when both have one.
                    mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImage = QueryGraphSviMemberiKojeImam.QueryTResult.StilSaSlikom_Slika_Graf
                    mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImageLayout = ImageLayout.Stretch
                    ' With an image background, the Y axis from 0 to its maximum gets four major
                    ' and eight minor units. For example, a maximum of 200 gives 50 and 25.
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.UnitMajor = (mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max - 0) / 4
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.UnitMinor = (mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max - 0) / 8
                ElseIf Not QueryGraphSviMemberiKojeImam.QuerySResult Is Nothing AndAlso QueryGraphSviMemberiKojeImam.QuerySResult.IsItStilSaSlikom_Graf Then
                    mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImage = QueryGraphSviMemberiKojeImam.QuerySResult.StilSaSlikom_Slika_Graf
                    mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImageLayout = ImageLayout.Stretch
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.UnitMajor = (mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max - 0) / 4
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.UnitMinor = (mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max - 0) / 8
                Else
                    ' Without a background image, any image left from an earlier run is removed.
                    mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImage = Nothing
                    mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImageLayout = ImageLayout.None
                End If

            Catch Exc As Exception
                ' Any exception shows this message with its text, and settings applied
                ' before the failure stay on the chart.
                MessageBox.Show("PUKO" & Environment.NewLine & Exc.Message)
            End Try

        End Sub

    End Class
End Namespace
