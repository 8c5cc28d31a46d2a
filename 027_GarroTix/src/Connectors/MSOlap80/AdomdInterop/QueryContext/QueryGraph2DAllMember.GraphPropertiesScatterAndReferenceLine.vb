' Configures the chart control held in mvarIQueryGraph2DStyle as a scatter (XY) plot and shades
' parts of its plot area with alarm zones. SetGraphProperties_Scatter copies the style flags onto
' chart group 0 and its axes and draws every series as unconnected symbols. It calls
' AdjustPieChart only for some data sizes, then loads saved settings through one of the
' SetGraph2DPropertiesFromFile routines. For a measure pair it splits the plot into four quadrant
' zones and titles the axes with the two measure captions. SetReferenceLine reads the current axis
' bounds and adds up to three horizontal bands whose limits come from the reference-line fields.
Imports GarroTixAdomdConstants
Imports GarroTix.CP3.Expressions
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject

#Region " Class Members "


#End Region
#Region " UpdateChart "
 
        ''' <summary>
        ''' Rebuilds the whole scatter setup on every call, so it can run again on a chart that
        ''' already holds zones, labels and styles from an earlier render.
        ''' </summary>
        Private Sub SetGraphProperties_Scatter()
            Try
                ' Old zones are removed first so that bands from an earlier render do not stay;
                ' only the measure-pair branch adds quadrant zones back.
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea IsNot Nothing Then
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones IsNot Nothing Then
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Clear()
                    End If
                End If

                ' The second assignment overrides the style's GraphType, so group 0 leaves this
                ' pair of lines as XYPlot.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = mvarIQueryGraph2DStyle.GraphType
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
                SetChartInteraction()

                ' Any text labels from an earlier render are dropped; each null check guards only
                ' its own level.
                If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing Then
                    If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing Then
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                    End If
                End If

                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot Then
                    ' ShowStacked is read from the style here because Stacked is only applied
                    ' further down.
                    If mvarIQueryGraph2DStyle.ShowStacked Then
                        ' With stacking on, mouse highlighting is switched off; otherwise moving
                        ' the mouse highlights a whole series.
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Item(0).ChartData.HighLight.Activation = C1.Win.C1Chart.HighlightActivationEnum.None
                    Else
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Item(0).ChartData.HighLight.Activation = C1.Win.C1Chart.HighlightActivationEnum.OnMouseMove
                    End If
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Item(0).ChartData.HighLight.PlotElement = C1.Win.C1Chart.PlotElementEnum.Series
                Else
                    ' Highlighting by single point is used only when group 0 is not an XY plot
                    ' when the test above runs.
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Item(0).ChartData.HighLight.Activation = C1.Win.C1Chart.HighlightActivationEnum.OnMouseMove
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Item(0).ChartData.HighLight.PlotElement = C1.Win.C1Chart.PlotElementEnum.Points
                End If

                ' Without a colour schema the control keeps whatever back colours it already had.
                If Not mvarIQueryGraph2DStyle.QueryGraphColorSchema Is Nothing Then
                    mvarIQueryGraph2DStyle.Chart2DControl.BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.BackgroundColor
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.PlotAreaColor
                End If

                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Visible = mvarIQueryGraph2DStyle.ShowLegend
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Inverted = mvarIQueryGraph2DStyle.ShowInverted
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Item(0).ShowOutline = mvarIQueryGraph2DStyle.ShowOutline
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Item(0).Stacked = mvarIQueryGraph2DStyle.ShowStacked


                ' The Y maximum comes from mvarMaxY, which is not computed in this method.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = mvarMaxY

                ' These grid settings from the style are overwritten below, where all four grid
                ' lines are forced on.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed = mvarIQueryGraph2DStyle.AxisXReversed
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible = mvarIQueryGraph2DStyle.AxisXVisible

                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed = mvarIQueryGraph2DStyle.AxisYReversed
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible = mvarIQueryGraph2DStyle.AxisYVisible

                ' The 3D view angles and depth are reset to zero whether or not Use3D is on.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Item(0).Use3D = mvarIQueryGraph2DStyle.Show3D
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = 0
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = 0
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = 0

                Dim lSeriesCount As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count
                ' The point count is taken from the first series, or 0 when the group has no series.
                Dim lPointCount As Integer = If(lSeriesCount > 0, mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).PointData.Length, 0) '3000 did crash

                Dim lSeriesIndex As Integer
                ' Each series is drawn with no connecting line and black-outlined symbols of size
                ' 8, which turns the XY plot into a scatter.
                For lSeriesIndex = 0 To lSeriesCount - 1
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(lSeriesIndex).LineStyle.Thickness = 0
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(lSeriesIndex).LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(lSeriesIndex).SymbolStyle.OutlineColor = Color.Black
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(lSeriesIndex).SymbolStyle.Size = 8
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(lSeriesIndex).SymbolStyle.OutlineWidth = 1
                Next

                ' Grid lines are always shown on the scatter, whatever GridLinesAxisX and
                ' GridLinesAxisY say.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = True

                ' AdjustPieChart runs only when the group is stacked, or when the data is small:
                ' 60 series of 5 points pass both tests (5 is not above 10, and 300 is not above
                ' 300) and reach it, while 20 series of 20 points give 400 and skip it.
                If lSeriesCount > 50 AndAlso lPointCount > 10 AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = False Then
                ElseIf lSeriesCount * lPointCount > 300 AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = False Then
                Else
                    AdjustPieChart()
                End If

                ' A measure pair, or a group whose type is Pie at this point, loads settings
                ' through the measure-pair routine. Errors from the other two loads are swallowed
                ' by the inner handler, so styling continues.
                If IsPairMeasure Then
                    SetGraph2DPropertiesFromFile_MeasurePair()
                Else
                    Try
                        If (mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie) Then
                            SetGraph2DPropertiesFromFile_MeasurePair()
                        Else
                            SetGraph2DPropertiesFromFile()
                        End If
                    Catch ex As Exception

                    End Try
                End If

                Dim lSeriesIndex2 As Integer
                ' The series styling is applied again after the settings are loaded, so these
                ' values, plus the Dot shape, win over anything the loaders set.
                For lSeriesIndex2 = 0 To lSeriesCount - 1
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(lSeriesIndex2).LineStyle.Thickness = 0
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(lSeriesIndex2).LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(lSeriesIndex2).SymbolStyle.OutlineColor = Color.Black
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(lSeriesIndex2).SymbolStyle.Size = 8
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(lSeriesIndex2).SymbolStyle.OutlineWidth = 1
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(lSeriesIndex2).SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot
                Next

                ' For a measure pair the plot is divided into four colour zones around the centre
                ' of the current axis ranges.
                If IsPairMeasure Then
                   
                    Dim AX As Double
                    Dim AXPlus1 As Double
                    Dim AXMid As Double
                    Dim AY As Double
                    Dim AYPlus1 As Double
                    Dim AYMid As Double

                    Dim TopRightZone As C1.Win.C1Chart.AlarmZone
                    Dim BottomRightZone As C1.Win.C1Chart.AlarmZone
                    Dim BottomLeftZone As C1.Win.C1Chart.AlarmZone
                    Dim TopLeftZone As C1.Win.C1Chart.AlarmZone

                    TopLeftZone = New C1.Win.C1Chart.AlarmZone
                    BottomLeftZone = New C1.Win.C1Chart.AlarmZone
                    BottomRightZone = New C1.Win.C1Chart.AlarmZone
                    TopRightZone = New C1.Win.C1Chart.AlarmZone

                    ' Midpoints of the current axis bounds: with X from 0 to 100 and Y from 0 to
                    ' 50, AXMid is 50 and AYMid is 25.
                    AX = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Min
                    AXPlus1 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Max
                    AXMid = (AX + AXPlus1) / 2.0

                    AY = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Min
                    AYPlus1 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max
                    AYMid = (AY + AYPlus1) / 2.0

                    ' With the example bounds, the zone named TopLeftZone covers X 0 to 50 and Y 0
                    ' to 25.
                    TopLeftZone.BackColor = Color.SeaShell
                    TopLeftZone.FarExtent = AXMid
                    TopLeftZone.NearExtent = AX
                    TopLeftZone.LowerExtent = AY
                    TopLeftZone.UpperExtent = AYMid
                    TopLeftZone.Visible = True

                    ' BottomLeftZone covers X 50 to 100 and Y 0 to 25 in the example.
                    BottomLeftZone.BackColor = Color.Ivory
                    BottomLeftZone.FarExtent = AXPlus1
                    BottomLeftZone.NearExtent = AXMid
                    BottomLeftZone.LowerExtent = AY
                    BottomLeftZone.UpperExtent = AYMid
                    BottomLeftZone.Visible = True

                    ' BottomRightZone covers X 50 to 100 and Y 25 to 50 in the example.
                    BottomRightZone.BackColor = Color.MintCream
                    BottomRightZone.FarExtent = AXPlus1
                    BottomRightZone.NearExtent = AXMid
                    BottomRightZone.LowerExtent = AYMid
                    BottomRightZone.UpperExtent = AYPlus1
                    BottomRightZone.Visible = True

                    ' TopRightZone covers X 0 to 50 and Y 25 to 50; being transparent, it lets the
                    ' plot-area colour show through.
                    TopRightZone.BackColor = Color.Transparent
                    TopRightZone.FarExtent = AXMid
                    TopRightZone.NearExtent = AX
                    TopRightZone.LowerExtent = AYMid
                    TopRightZone.UpperExtent = AYPlus1
                    TopRightZone.Visible = True

                    ' The zones are cleared again right before adding, so repeated calls do not
                    ' pile up quadrants.
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Clear()

                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Add(TopLeftZone)
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Add(BottomLeftZone)
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Add(TopRightZone)
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Add(BottomRightZone)

                    ' Only group 0 is drawn for a pair, and it is never stacked.
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Visible = False
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False

                    ' Any type other than XYPlot, Bar or Area is changed to Bar.
                    If Not (mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot Or mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar Or mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area) Then
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
                    End If

                    ' The caption of Measure1 becomes the footer (below the X axis) and that of
                    ' Measure2 the header; in each loop the first matching measure name wins.
                    If Not QueryMeasuresInMDX Is Nothing Then

                        For Each qm As QueryMeasure In QueryMeasuresInMDX
                            If qm.MeasureName = Measure1UniqueName Then
                                mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text = qm.MeasureCaption
                                Exit For
                            End If
                        Next

                        For Each qm As QueryMeasure In QueryMeasuresInMDX
                            If qm.MeasureName = Measure2UniqueName Then
                                mvarIQueryGraph2DStyle.Chart2DControl.Header.Text = qm.MeasureCaption
                                Exit For
                            End If
                        Next
                    Else

                        ' Without the measure list, the first 12 characters and the last character
                        ' are cut from each unique name. A 20-character name leaves 7 characters,
                        ' and a name shorter than 13 characters throws, which the outer handler
                        ' reports.
                        Dim s = Measure1UniqueName
                        s = s.Substring(12, s.Length - 12)
                        s = s.Substring(0, s.Length - 1)
                        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text = s

                        Dim q = Measure2UniqueName
                        q = q.Substring(12, q.Length - 12)
                        q = q.Substring(0, q.Length - 1)
                        mvarIQueryGraph2DStyle.Chart2DControl.Header.Text = q
                    End If

                    ' The header sits on the west side, turned 90 degrees, so it labels the Y
                    ' axis, while the footer labels the X axis from below.
                    mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = C1.Win.C1Chart.CompassEnum.West
                    mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = C1.Win.C1Chart.CompassEnum.South
                    mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Rotation = C1.Win.C1Chart.RotationEnum.Rotate90
                    mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Rotation = C1.Win.C1Chart.RotationEnum.Rotate0
                    mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible = True
                    mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible = True
                    mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.South

                    Exit Sub
                End If

            Catch ex As Exception
                ' The message carries the exception's text, and every step after the failure
                ' is skipped.
                MessageBox.Show("PUKO" & Environment.NewLine & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Replaces all plot-area alarm zones, including any quadrants from the scatter setup, with
        ''' horizontal bands that span the full X range at the current axis bounds.
        ''' </summary>
        Private Sub SetReferenceLine()
            Try


                Dim CountSeries As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count   'Series Count
                ' When the group has no series, SeriesList(0) throws here, before any zones are
                ' cleared, and only the message box results.
                Dim CountPoint As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).PointData.Length '3000 did crash

                ' Old zones are cleared before the bands chosen by the three flags are added.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Clear()

                Dim MidZone As C1.Win.C1Chart.AlarmZone
                Dim LowZone As C1.Win.C1Chart.AlarmZone
                Dim HighZone As C1.Win.C1Chart.AlarmZone
                MidZone = New C1.Win.C1Chart.AlarmZone
                LowZone = New C1.Win.C1Chart.AlarmZone
                HighZone = New C1.Win.C1Chart.AlarmZone

                Dim AXPlus1 As Double
                Dim AY As Double
                Dim AYPlus1 As Double

                ' The axis bounds are read as they stand now, so the bands match the axis scale
                ' set before this call.
                Dim AX As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Min
                AXPlus1 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Max
                Dim AXMid As Double = (AX + AXPlus1) / 2.0

                AY = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Min
                AYPlus1 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max
                Dim AYMid As Double = (AY + AYPlus1) / 2.0


                ' The low band runs from the Y minimum up to the low value: with Y from 0 to 100
                ' and a low value of 20, it shades 0 to 20.
                If IsReferentnaLinija_Low Then

                    LowZone.BackColor = Color.Ivory
                    LowZone.FarExtent = AXPlus1
                    LowZone.NearExtent = AX
                    LowZone.LowerExtent = AY
                    LowZone.UpperExtent = ReferentnaLinijaVrijednost_Low
                    LowZone.Visible = True
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Add(LowZone)
                End If


                ' The high band runs from the high value up to the Y maximum; with a high value of
                ' 80 on a 0 to 100 axis, it shades 80 to 100.
                If IsReferentnaLinija_High Then

                    HighZone.BackColor = Color.SeaShell
                    HighZone.FarExtent = AXPlus1
                    HighZone.NearExtent = AX
                    HighZone.LowerExtent = ReferentnaLinijaVrijednost_High
                    HighZone.UpperExtent = AYPlus1
                    HighZone.Visible = True
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Add(HighZone)

                End If


                ' The mid band lies between its two values, which are not checked against the low
                ' and high bands, so bands can overlap. Zones are added low, then high, then mid.
                If IsReferentnaLinija_Mid Then
                    MidZone.BackColor = Color.MintCream
                    MidZone.FarExtent = AXPlus1
                    MidZone.NearExtent = AX
                    MidZone.LowerExtent = ReferentnaLinijaVrijednost_Mid_Low
                    MidZone.UpperExtent = ReferentnaLinijaVrijednost_Mid_High
                    MidZone.Visible = True
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Add(MidZone)
                End If

            Catch ex As Exception
                ' Any failure, including an empty series list, ends the method here, leaving
                ' whichever bands were already added.
                MessageBox.Show("PUKO_REFERENCE_LINE" + vbCrLf + ex.Message)
            End Try
        End Sub

#End Region


    End Class

End Namespace
