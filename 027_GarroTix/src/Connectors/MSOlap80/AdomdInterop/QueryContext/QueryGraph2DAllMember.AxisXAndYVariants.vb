' Configures the X and Y axes of a C1Chart 2D chart for a query graph by writing range,
' annotation, tick and scroll-bar settings straight onto
' mvarIQueryGraph2DStyle.Chart2DControl.ChartArea. The two Friend PairMeasure entry points check
' IsItScatter, then IsMeasureAsLabel, then MeasurePairSeparatePoints, and hand off to the private
' variants. Category X setups place DataLabels at positions 1 to mvarDataPoints. Value axes take
' their limits from fields such as mvarMinY, mvarMaxY, their stacked and _Series1 counterparts, or
' measure extremes in QueryMeasuresInMDX, so those fields must hold the data's limits before any
' of these methods runs. SetAxisFormats is shared by the value axes and reads A.Max, so each
' caller sets Max before calling it.
#Region "Imports"

Imports C1.Win.C1Chart
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Orion
Imports System.Drawing


#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryGraph2DAllMember
    Inherits BaseObject

#Region "mvar Declarations"
    ' The data points in the chart
    ' Min-Max matrix values
    ' Stacked chart Min-Max matrix values


#End Region 'mvar Declarations


#Region "Old Theme (To be removed)"

#Region "Set Axis Old"

#Region " SetAxisForGraph_ColumnsAsOneAxis"


    ''' <summary>
    ''' Lays out AxisX as a category axis: one slot per data point at whole-number positions 1 to
    ''' mvarDataPoints, each named by the matching entry of DataLabels. The range is written
    ''' explicitly even though the Auto flags above are on.
    ''' </summary>
    Friend Sub SetAxisXForGraph_ColumnsAsOneAxis()
        Dim A As C1.Win.C1Chart.Axis
        Dim ValLabel As ValueLabel
        Dim i As Integer

        ' The axis object belongs to the chart control, so every setting below changes the live
        ' chart rather than a copy.
        A = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX

        ' ValueLabels mode shows only the text of labels added to A.ValueLabels, so the numeric
        ' positions themselves are never printed.
        A.AnnoMethod = AnnotationMethodEnum.ValueLabels
        A.AutoOrigin = True
        A.AutoMajor = True
        A.AutoMinor = True
        A.AutoMin = True
        A.AutoMax = True
        A.Thickness = 1
        A.TickMajor = TickMarksEnum.Outside
        A.TickMinor = TickMarksEnum.None
        A.OnTop = False

        ' Labels from an earlier layout are cleared first; otherwise they would pile up each time
        ' the axis is rebuilt.
        A.ValueLabels.Clear()
        ' With several points, a half-unit margin sits on each side of the first and last slot:
        ' for 4 points the range is 0.5 to 4.5. With one point the range is 0 to 2, which centres
        ' the point at 1. With zero points it is 0 to 1.
        If mvarDataPoints > 1 Then
            A.Max = mvarDataPoints + 0.5
            A.Min = 0.5
        Else
            A.Max = mvarDataPoints + 1
            A.Min = 0
        End If

        ' Labels are added only when DataLabels exists and the style asks for X labels; otherwise
        ' the axis has no value labels and shows no category text.
        If Not DataLabels Is Nothing AndAlso mvarIQueryGraph2DStyle.ShowLabelsX Then
            For i = 0 To mvarDataPoints - 1
                ' The guard stops the loop at the end of DataLabels when there are fewer labels
                ' than points, so the remaining slots stay unlabelled instead of raising an index
                ' error.
                If i < DataLabels.Count Then
                    ValLabel = A.ValueLabels.AddNewLabel
                    ' The position is i + 1 because the slots run from 1, matching the range set
                    ' above.
                    ValLabel.NumericValue = i + 1
                    ValLabel.Text = DataLabels(i).Value
                End If
            Next

            ' The 45-degree rotation is applied only when labels were requested, which lets long
            ' category names fit without overlapping.
            A.AnnotationRotation = 45
        End If

        A.ScrollBar.Alignment = StringAlignment.Center
        A.ScrollBar.Appearance = CType(2, ScrollBarAppearanceEnum)
        A.ScrollBar.Buttons = CType(3, AxisScrollBarButtonFlags)
        ' The scroll bar covers 0 to mvarDataPoints + 1, one unit wider than the axis range on
        ' each side, and it is hidden below, so it has no effect unless it is made visible
        ' elsewhere.
        A.ScrollBar.Max = mvarDataPoints + 1
        A.ScrollBar.Min = 0
        A.ScrollBar.Scale = 1
        A.ScrollBar.Size = 10
        A.ScrollBar.Step = 0.1

        A.ScrollBar.Value = 0
        A.ScrollBar.Visible = False

        A = Nothing
    End Sub

#End Region  'SetAxisForGraph_ColumnsAsOneAxis

#Region "Set Axis New"

#Region "Pair Measure Set Axis X"

    ''' <summary>
    ''' Entry point for the X axis of a two-measure graph. Scatter is tested before
    ''' measure-as-label, so when both flags are true the scatter layout wins. Any other case falls
    ''' through to the category layout.
    ''' </summary>
    Friend Sub SetAxisXForGraph_PairMeasure()

        If IsItScatter Then
            SetAxisXForGraph_Scatter()
        ElseIf IsMeasureAsLabel Then
            SetAxisXForGraph_MeasureAsLabel()
        Else
            Dim A As C1.Win.C1Chart.Axis
            Dim ValLabel As ValueLabel
            Dim i As Integer

            ' Same category layout as SetAxisXForGraph_ColumnsAsOneAxis, with the same half-unit
            ' margins and label positions.
            A = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX

            A.AnnoMethod = AnnotationMethodEnum.ValueLabels
            A.AutoOrigin = True
            A.AutoMajor = True
            A.AutoMinor = True
            A.AutoMin = True
            A.AutoMax = True
            A.Thickness = 1
            A.TickMajor = TickMarksEnum.Outside
            A.TickMinor = TickMarksEnum.None
            A.OnTop = False

            A.ValueLabels.Clear()
            If mvarDataPoints > 1 Then
                A.Max = mvarDataPoints + 0.5
                A.Min = 0.5
            Else
                A.Max = mvarDataPoints + 1
                A.Min = 0
            End If

            If Not DataLabels Is Nothing AndAlso mvarIQueryGraph2DStyle.ShowLabelsX Then
                For i = 0 To mvarDataPoints - 1
                    If i < DataLabels.Count Then
                        ValLabel = A.ValueLabels.AddNewLabel
                        ValLabel.NumericValue = i + 1
                        ValLabel.Text = DataLabels(i).Value
                    End If
                Next

                A.AnnotationRotation = 45
            End If

            A.ScrollBar.Alignment = StringAlignment.Center
            A.ScrollBar.Appearance = CType(2, ScrollBarAppearanceEnum)
            A.ScrollBar.Buttons = CType(3, AxisScrollBarButtonFlags)
            A.ScrollBar.Max = mvarDataPoints + 1
            A.ScrollBar.Min = 0
            A.ScrollBar.Scale = 1
            A.ScrollBar.Size = 10
            A.ScrollBar.Step = 0.1

            A.ScrollBar.Value = 0
            A.ScrollBar.Visible = False

            A = Nothing
        End If
    End Sub

#End Region 'Pair Measure Set Axis

#Region "Set Axis for Graph Measure As Label"

    ''' <summary>
    ''' Category X layout used when measures act as labels. The settings and range rules match the
    ''' column layout above, so a change to one does not reach the other.
    ''' </summary>
    Private Sub SetAxisXForGraph_MeasureAsLabel()
        Dim A As C1.Win.C1Chart.Axis
        Dim ValLabel As ValueLabel
        Dim i As Integer

        A = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX

        A.AnnoMethod = AnnotationMethodEnum.ValueLabels
        A.AutoOrigin = True
        A.AutoMajor = True
        A.AutoMinor = True
        A.AutoMin = True
        A.AutoMax = True
        A.Thickness = 1
        A.TickMajor = TickMarksEnum.Outside
        A.TickMinor = TickMarksEnum.None
        A.OnTop = False

        A.ValueLabels.Clear()
        If mvarDataPoints > 1 Then
            A.Max = mvarDataPoints + 0.5
            A.Min = 0.5
        Else
            A.Max = mvarDataPoints + 1
            A.Min = 0
        End If

        If Not DataLabels Is Nothing AndAlso mvarIQueryGraph2DStyle.ShowLabelsX Then
            For i = 0 To mvarDataPoints - 1
                If i < DataLabels.Count Then
                    ValLabel = A.ValueLabels.AddNewLabel
                    ValLabel.NumericValue = i + 1
                    ValLabel.Text = DataLabels(i).Value
                End If
            Next

            A.AnnotationRotation = 45
        End If

        A.ScrollBar.Alignment = StringAlignment.Center
        A.ScrollBar.Appearance = CType(2, ScrollBarAppearanceEnum)
        A.ScrollBar.Buttons = CType(3, AxisScrollBarButtonFlags)
        A.ScrollBar.Max = mvarDataPoints + 1
        A.ScrollBar.Min = 0
        A.ScrollBar.Scale = 1
        A.ScrollBar.Size = 10
        A.ScrollBar.Step = 0.1

        A.ScrollBar.Value = 0
        A.ScrollBar.Visible = False

        A = Nothing
    End Sub

#End Region 'Set Axis for Graph Measure As Label

#Region "Set Axis for Graph Scatter Not Pair"

    ''' <summary>
    ''' Turns AxisX into a numeric value axis for a scatter graph. The range comes from the first
    ''' measure's extremes and is padded by 10 percent; the padded limits are also kept in mvarMinX
    ''' and mvarMaxX.
    ''' </summary>
    Private Sub SetAxisXForGraph_Scatter()
        Dim MeasureMaxValue As Double
        Dim MeasureMinValue As Double
        Dim i As Integer

        i = 0

        ' Measure1index picks the measure whose extremes bound the X axis; those extremes must
        ' already be filled in on the QueryMeasuresInMDX entry.
        MeasureMaxValue = QueryMeasuresInMDX(Measure1index).MeasureMaxValue
        MeasureMinValue = QueryMeasuresInMDX(Measure1index).MeasureMinValue


        ' All positive: the axis is pinned at 0 and padded above, so a min of 20 and a max of 200
        ' give 0 to 220.
        If MeasureMaxValue > 0 AndAlso MeasureMinValue > 0 Then
            mvarMinX = 0
            mvarMaxX = MeasureMaxValue * 1.1
        ElseIf MeasureMaxValue <= 0 AndAlso MeasureMinValue <= 0 Then
            mvarMaxX = 0
            mvarMinX = MeasureMinValue * 1.1

        Else
            mvarMinX = MeasureMinValue * 1.1
            mvarMaxX = MeasureMaxValue * 1.1
        End If

        Dim A As C1.Win.C1Chart.Axis
        Dim ValLabel As ValueLabel
        'measure only
        A = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX
        ' Values mode prints the numbers themselves, formatted manually by the string
        ' SetAxisFormats chooses.
        A.AnnoMethod = AnnotationMethodEnum.Values
        A.AnnoFormat = FormatEnum.NumericManual
        A.AutoOrigin = True
        A.AutoMajor = True
        A.AutoMinor = True
        A.AutoMin = True
        ' AutoMax is switched off so the padded maximum assigned below is kept rather than
        ' recalculated by the chart.
        A.AutoMax = False
        A.Thickness = 1
        A.TickMajor = TickMarksEnum.Outside
        A.TickMinor = TickMarksEnum.Outside
        A.OnTop = False

        A.ValueLabels.Clear()
        ' A negative minimum gets the same 10 percent padding as mvarMinX, and the automatic
        ' origin is turned off. Otherwise the axis starts at 0.
        If MeasureMinValue < 0 Then
            A.Min = MeasureMinValue * 1.1
            A.AutoOrigin = False
        Else
            A.Min = 0
        End If

        ' Max is assigned before SetAxisFormats because the format scale is chosen from A.Max.
        A.Max = mvarMaxX
      
      
        SetAxisFormats(A, Me.Measure1Format)

     

        ' Value labels are still collected here with the same category positions 1 to
        ' mvarDataPoints, although annotation uses Values mode.
        If Not DataLabels Is Nothing AndAlso mvarIQueryGraph2DStyle.ShowLabelsX Then
            For i = 0 To mvarDataPoints - 1
                If i < DataLabels.Count Then
                    ValLabel = A.ValueLabels.AddNewLabel
                    ValLabel.NumericValue = i + 1
                    ValLabel.Text = DataLabels(i).Value
                End If
            Next

            A.AnnotationRotation = 45
        End If

        A.ScrollBar.Alignment = StringAlignment.Center
        A.ScrollBar.Appearance = CType(2, ScrollBarAppearanceEnum)
        A.ScrollBar.Buttons = CType(3, AxisScrollBarButtonFlags)
        ' The scroll-bar range copies the final axis range, so it must follow the Min and Max
        ' assignments.
        A.ScrollBar.Max = A.Max
        A.ScrollBar.Min = A.Min
        A.ScrollBar.Scale = 1
        A.ScrollBar.Size = 10
        A.ScrollBar.Step = 0.1

        A.ScrollBar.Value = 0
        A.ScrollBar.Visible = False

        A = Nothing

    End Sub

#End Region 'Set Axis for Graph Scatter Not Pair


#Region " Set Axis for Graph Measure As Label 2"


    ''' <summary>
    ''' Sets up two value axes: AxisY on the left for the first measure, using mvarMinY and
    ''' mvarMaxY, and AxisY2 on the right for the second, using the _Series1 fields.
    ''' </summary>
    Private Sub SetAxisYForGraph_MeasureAsLabel1()
        ' IsStacked is fixed to False, so every branch below uses the unstacked fields.
        Dim IsStacked As Boolean = False
        Dim A As C1.Win.C1Chart.Axis
        A = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY

        A.AnnoMethod = AnnotationMethodEnum.Values
        A.AnnoFormat = FormatEnum.NumericManual

        A.AutoOrigin = True
        A.AutoMajor = True
        A.AutoMinor = True
        A.AutoMin = True
        A.AutoMax = False

        A.Origin = 0
        A.Compass = CompassEnum.West   ' XYLEFT
        A.OnTop = False

        ' When the minimum is negative, the origin moves to that minimum and auto-origin is
        ' switched off. For mvarMinY = -40, the axis starts at -40 and crosses there rather than
        ' at 0.
        If mvarMinY < 0 Then
            A.Min = mvarMinY
            A.AutoOrigin = False
            A.Origin = mvarMinY
        Else
            A.Min = 0
        End If


        If IsStacked Then
            A.Max = mvarStackedMaxY
        Else
            A.Max = mvarMaxY
        End If

        ' This later assignment replaces the Min set above. Unstacked, A.Min always ends as
        ' mvarMinY, so a value of 15 starts the axis at 15, not 0; the earlier branch still
        ' decides Origin and AutoOrigin.
        If IsStacked Then
            A.Min = mvarStackedMinY
        Else
            A.Min = mvarMinY
        End If


        ' Called only after Max is final, since SetAxisFormats picks its K or M scale from A.Max.
        SetAxisFormats(A, Me.Measure1Format)
        A.Thickness = 1
        A.TickMajor = TickMarksEnum.Outside
        A.TickMinor = TickMarksEnum.Outside

        A.ScrollBar.Alignment = StringAlignment.Center
        A.ScrollBar.Appearance = CType(2, ScrollBarAppearanceEnum)
        A.ScrollBar.Buttons = CType(3, AxisScrollBarButtonFlags)
        A.ScrollBar.Max = A.Max
        A.ScrollBar.Min = A.Min
        A.ScrollBar.Scale = 1
        A.ScrollBar.Size = 10
        A.ScrollBar.Step = 0.1

        A.ScrollBar.Value = 0
        A.ScrollBar.Visible = False

        A = Nothing

        ' The secondary axis repeats the primary rules with the second series' fields and
        ' Measure2Format. Its scroll bar is not configured here.
        Dim A2 As C1.Win.C1Chart.Axis
        A2 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2

        A2.AnnoMethod = AnnotationMethodEnum.Values
        A2.AnnoFormat = FormatEnum.NumericManual

        A2.AutoOrigin = True
        A2.AutoMajor = True
        A2.AutoMinor = True
        A2.AutoMin = True
        A2.AutoMax = False

        A2.Origin = 0
        A2.Compass = CompassEnum.East '        XYRIGHT
        A2.OnTop = False

        ' A negative minimum moves this axis's origin to that minimum, the same as on AxisY.
        If mvarMinY_Series1 < 0 Then
            A2.Min = mvarMinY_Series1
            A2.AutoOrigin = False
            A2.Origin = mvarMinY_Series1
        Else
            A2.Min = 0
        End If

        If IsStacked Then
            A2.Max = mvarStackedMaxY_Series1
        Else
            A2.Max = mvarMaxY_Series1
        End If

        If IsStacked Then
            A2.Min = mvarStackedMinY_Series1
        Else
            A2.Min = mvarMinY_Series1
        End If
        ' The second measure keeps its own number format, so the two sides can be scaled
        ' differently, for example K on the left and plain numbers on the right.
        Me.SetAxisFormats(A2, Me.Measure2Format)

        A2.Thickness = 1
        A2.TickMajor = TickMarksEnum.Outside
        A2.TickMinor = TickMarksEnum.Outside

        A2 = Nothing
    End Sub


#End Region 'Set Axis for Graph Measure As Label 2

#Region "Set Axis Y "


    ''' <summary>
    ''' Single-axis Y setup. The stacking flag is read from the first chart group, so ChartGroups
    ''' must contain at least one group before this call.
    ''' </summary>
    Friend Sub SetAxisYForGraph1()
        Dim Stacked As Boolean
        Dim A As C1.Win.C1Chart.Axis
        ' A stacked group needs the stacked maximum because stacked values add up above any single
        ' point's value.
        Stacked = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked
        A = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY

        A.AnnoMethod = AnnotationMethodEnum.Values
        A.AnnoFormat = FormatEnum.NumericManual
        ' Uses the fixed "n" numeric format instead of SetAxisFormats, so no K or M scaling is
        ' applied on this path.
        A.AnnoFormatString = "n"

        A.AutoOrigin = True
        A.AutoMajor = True
        A.AutoMinor = True
        A.AutoMin = False
        A.AutoMax = False

        ' AutoMin is off and Min is fixed at 0, so negative values fall below the visible range on
        ' this path.
        A.Min = 0

        If Stacked Then
            A.Max = mvarStackedMaxY
        Else
            A.Max = mvarMaxY
        End If

        A.Thickness = 1
        A.TickMajor = TickMarksEnum.Outside
        A.TickMinor = TickMarksEnum.Outside

        A.ScrollBar.Alignment = StringAlignment.Center
        A.ScrollBar.Appearance = CType(2, ScrollBarAppearanceEnum)
        A.ScrollBar.Buttons = CType(3, AxisScrollBarButtonFlags)
        ' The scroll bar mirrors the final axis range.
        A.ScrollBar.Max = A.Max
        A.ScrollBar.Min = A.Min
        A.ScrollBar.Scale = 1
        A.ScrollBar.Size = 10
        A.ScrollBar.Step = 0.1

        A.ScrollBar.Value = 0
        A.ScrollBar.Visible = False

        A = Nothing

    End Sub

#End Region '"Set Axis Y


#Region "Pair Measure Set Axis Y "

    ''' <summary>
    ''' Entry point for the Y axes of a two-measure graph. The order of checks matters: scatter
    ''' first, then measure-as-label, then separate points, and only then the default dual-axis
    ''' layout written inline below.
    ''' </summary>
    Friend Sub SetAxisYForGraph_PairMeasure()

        If IsItScatter Then
            SetAxisYForGraph_Scatter()

        ElseIf IsMeasureAsLabel Then
            SetAxisYForGraph_MeasureAsLabel()

        Else
            ' MeasurePairSeparatePoints selects the variant that takes the left axis from the
            ' stacked fields.
            If MeasurePairSeparatePoints Then
                SetAxisYForGraph_PairMeasure_Unstacked()
            Else
                ' Default pair layout: IsStacked is fixed to False, so AxisY takes mvarMinY and
                ' mvarMaxY and AxisY2 takes the _Series1 limits.
                Dim IsStacked As Boolean = False
                Dim A As C1.Win.C1Chart.Axis
                A = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY

                A.AnnoMethod = AnnotationMethodEnum.Values
                A.AnnoFormat = FormatEnum.NumericManual

                A.AutoOrigin = True
                A.AutoMajor = True
                A.AutoMinor = True
                A.AutoMin = True
                A.AutoMax = False

                A.Origin = 0
                A.Compass = CompassEnum.West   ' XYLEFT
                A.OnTop = False

                ' The origin moves to the minimum only when that minimum is negative.
                If mvarMinY < 0 Then
                    A.Min = mvarMinY
                    A.AutoOrigin = False
                    A.Origin = mvarMinY
                Else
                    A.Min = 0
                End If


                If IsStacked Then
                    A.Max = mvarStackedMaxY
                Else
                    A.Max = mvarMaxY
                End If

                ' As in the other dual-axis setups, this second Min assignment is the one that
                ' stays, so A.Min ends as mvarMinY.
                If IsStacked Then
                    A.Min = mvarStackedMinY
                Else
                    A.Min = mvarMinY
                End If


                ' The primary axis is formatted with Measure1Format once its Max is known.
                SetAxisFormats(A, Me.Measure1Format)
                A.Thickness = 1
                A.TickMajor = TickMarksEnum.Outside
                A.TickMinor = TickMarksEnum.Outside

                A.ScrollBar.Alignment = StringAlignment.Center
                A.ScrollBar.Appearance = CType(2, ScrollBarAppearanceEnum)
                A.ScrollBar.Buttons = CType(3, AxisScrollBarButtonFlags)
                A.ScrollBar.Max = A.Max
                A.ScrollBar.Min = A.Min
                A.ScrollBar.Scale = 1
                A.ScrollBar.Size = 10
                A.ScrollBar.Step = 0.1

                A.ScrollBar.Value = 0
                A.ScrollBar.Visible = False

                A = Nothing

                ' The right-hand axis carries the second measure, so the two measures can use
                ' different scales.
                Dim A2 As C1.Win.C1Chart.Axis
                A2 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2

                A2.AnnoMethod = AnnotationMethodEnum.Values
                A2.AnnoFormat = FormatEnum.NumericManual

                A2.AutoOrigin = True
                A2.AutoMajor = True
                A2.AutoMinor = True
                A2.AutoMin = True
                A2.AutoMax = False

                A2.Origin = 0
                A2.Compass = CompassEnum.East '        XYRIGHT
                A2.OnTop = False

                If mvarMinY_Series1 < 0 Then
                    A2.Min = mvarMinY_Series1
                    A2.AutoOrigin = False
                    A2.Origin = mvarMinY_Series1
                Else
                    A2.Min = 0
                End If

                If IsStacked Then
                    A2.Max = mvarStackedMaxY_Series1
                Else
                    A2.Max = mvarMaxY_Series1
                End If

                If IsStacked Then
                    A2.Min = mvarStackedMinY_Series1
                Else
                    A2.Min = mvarMinY_Series1
                End If
                ' The second axis uses Measure2Format, scaled by its own Max.
                Me.SetAxisFormats(A2, Me.Measure2Format)

                A2.Thickness = 1
                A2.TickMajor = TickMarksEnum.Outside
                A2.TickMinor = TickMarksEnum.Outside

                A2 = Nothing
            End If
        End If


      
    End Sub
#End Region 'Pair Measure Set Axis Y



    ''' <summary>
    ''' Dual-axis Y setup for separate measure points: the left axis takes the stacked limits, while
    ''' the right axis keeps the plain _Series1 limits.
    ''' </summary>
    Private Sub SetAxisYForGraph_PairMeasure_Unstacked()
        ' IsStacked starts True so that AxisY reads mvarStackedMaxY and mvarStackedMinY.
        Dim IsStacked As Boolean = True

        Dim A As C1.Win.C1Chart.Axis
        A = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY

        A.AnnoMethod = AnnotationMethodEnum.Values
        A.AnnoFormat = FormatEnum.NumericManual

        A.AutoOrigin = True
        A.AutoMajor = True
        A.AutoMinor = True
        A.AutoMin = True
        A.AutoMax = False

        A.Origin = 0
        A.Compass = CompassEnum.West   ' XYLEFT
        A.OnTop = False

        If mvarMinY < 0 Then
            A.Min = mvarMinY
            A.AutoOrigin = False
            A.Origin = mvarMinY
        Else
            A.Min = 0
        End If


        ' With IsStacked True, Max is mvarStackedMaxY and the Min assigned next becomes
        ' mvarStackedMinY, which replaces the value set just above.
        If IsStacked Then
            A.Max = mvarStackedMaxY
        Else
            A.Max = mvarMaxY
        End If

        If IsStacked Then
            A.Min = mvarStackedMinY
        Else
            A.Min = mvarMinY
        End If


        SetAxisFormats(A, Me.Measure1Format)
        A.Thickness = 1
        A.TickMajor = TickMarksEnum.Outside
        A.TickMinor = TickMarksEnum.Outside

        A.ScrollBar.Alignment = StringAlignment.Center
        A.ScrollBar.Appearance = CType(2, ScrollBarAppearanceEnum)
        A.ScrollBar.Buttons = CType(3, AxisScrollBarButtonFlags)
        A.ScrollBar.Max = A.Max
        A.ScrollBar.Min = A.Min
        A.ScrollBar.Scale = 1
        A.ScrollBar.Size = 10
        A.ScrollBar.Step = 0.1

        A.ScrollBar.Value = 0
        A.ScrollBar.Visible = False

        A = Nothing

        ' Reset before the second axis so AxisY2 reads the per-series fields, not the stacked
        ' ones.
        IsStacked = False
        Dim A2 As C1.Win.C1Chart.Axis
        A2 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2

        A2.AnnoMethod = AnnotationMethodEnum.Values
        A2.AnnoFormat = FormatEnum.NumericManual

        A2.AutoOrigin = True
        A2.AutoMajor = True
        A2.AutoMinor = True
        A2.AutoMin = True
        A2.AutoMax = False

        A2.Origin = 0
        A2.Compass = CompassEnum.East '        XYRIGHT
        A2.OnTop = False

        If mvarMinY_Series1 < 0 Then
            A2.Min = mvarMinY_Series1
            A2.AutoOrigin = False
            A2.Origin = mvarMinY_Series1
        Else
            A2.Min = 0
        End If

        ' With IsStacked now False, AxisY2 ends with mvarMaxY_Series1 and mvarMinY_Series1.
        If IsStacked Then
            A2.Max = mvarStackedMaxY_Series1
        Else
            A2.Max = mvarMaxY_Series1
        End If

        If IsStacked Then
            A2.Min = mvarStackedMinY_Series1
        Else
            A2.Min = mvarMinY_Series1
        End If
        Me.SetAxisFormats(A2, Me.Measure2Format)

        A2.Thickness = 1
        A2.TickMajor = TickMarksEnum.Outside
        A2.TickMinor = TickMarksEnum.Outside

        A2 = Nothing
    End Sub


    ''' <summary>
    ''' Picks the annotation format for a value axis from its current Max, so callers must set Max
    ''' first. Mformat must not be Nothing, because Contains is called on it directly.
    ''' </summary>
    Private Sub SetAxisFormats(ByRef A As C1.Win.C1Chart.Axis, ByVal Mformat As String)
        ' Percent formats are used as given and never rescaled to K or M.
        If Mformat.Contains("%") Then
            A.AnnoFormatString = Mformat
        Else

            Dim temp As Boolean = True
            ' Comparing True with each condition is the same as testing the condition itself. A
            ' Max from 0 up to, but not including, 1000 keeps the caller's format.
            If temp = (A.Max >= 0 AndAlso A.Max < 1000) Then
                A.AnnoFormatString = Mformat

            ElseIf temp = (A.Max >= 1000 AndAlso A.Max < 1000000) Then
                ' In .NET custom numeric formats, a comma just before the decimal point divides by
                ' 1000, so for a Max in the thousands a value of 25000 shows as 25.00 K.
                A.AnnoFormatString = "#,#0,.00 K"

            ElseIf temp = (A.Max >= 1000000) Then
                ' Two commas divide by a million, so 3500000 shows as 3.50 M.
                A.AnnoFormatString = "#,#0,,.00 M"
            Else
                ' A negative Max reaches this branch and keeps the caller's format without
                ' scaling.
                A.AnnoFormatString = Mformat
            End If
        End If
    End Sub


#End Region 'Set Axis New


#Region "New Theme"

#Region "New Theme Scatter not Pair"

    ''' <summary>
    ''' Single left-axis Y setup for scatter graphs. IsStacked is fixed to False, so the range is
    ''' mvarMinY to mvarMaxY, with the origin moved when the minimum is negative. AxisY2 is left
    ''' unchanged.
    ''' </summary>
    Private Sub SetAxisYForGraph_Scatter()
        Dim IsStacked As Boolean = False
        Dim A As C1.Win.C1Chart.Axis
        A = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY

        A.AnnoMethod = AnnotationMethodEnum.Values
        A.AnnoFormat = FormatEnum.NumericManual

        A.AutoOrigin = True
        A.AutoMajor = True
        A.AutoMinor = True
        A.AutoMin = True
        A.AutoMax = False

        A.Origin = 0
        A.Compass = CompassEnum.West   ' XYLEFT
        A.OnTop = False

        If mvarMinY < 0 Then
            A.Min = mvarMinY
            A.AutoOrigin = False
            A.Origin = mvarMinY
        Else
            A.Min = 0
        End If


        If IsStacked Then
            A.Max = mvarStackedMaxY
        Else
            A.Max = mvarMaxY
        End If

        If IsStacked Then
            A.Min = mvarStackedMinY
        Else
            A.Min = mvarMinY
        End If


        SetAxisFormats(A, Me.Measure1Format)
        A.Thickness = 1
        A.TickMajor = TickMarksEnum.Outside
        A.TickMinor = TickMarksEnum.Outside

        A.ScrollBar.Alignment = StringAlignment.Center
        A.ScrollBar.Appearance = CType(2, ScrollBarAppearanceEnum)
        A.ScrollBar.Buttons = CType(3, AxisScrollBarButtonFlags)
        A.ScrollBar.Max = A.Max
        A.ScrollBar.Min = A.Min
        A.ScrollBar.Scale = 1
        A.ScrollBar.Size = 10
        A.ScrollBar.Step = 0.1

        A.ScrollBar.Value = 0
        A.ScrollBar.Visible = False

        A = Nothing
    End Sub

#End Region

#Region "New Theme Pareto"
    ''' <summary>
    ''' Dual-axis Y setup for Pareto graphs. The ranges follow the same rules as the default pair
    ''' layout, but both axes are formatted with MeasureFormatToUse instead of separate per-measure
    ''' formats.
    ''' </summary>
    Private Sub SetAxisYForGraph_Pareto()
        Dim IsStacked As Boolean = False
        Dim A As C1.Win.C1Chart.Axis
        A = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY

        A.AnnoMethod = AnnotationMethodEnum.Values
        A.AnnoFormat = FormatEnum.NumericManual

        A.AutoOrigin = True
        A.AutoMajor = True
        A.AutoMinor = True
        A.AutoMin = True
        A.AutoMax = False

        A.Origin = 0
        A.Compass = CompassEnum.West   ' XYLEFT
        A.OnTop = False

        If mvarMinY < 0 Then
            A.Min = mvarMinY
            A.AutoOrigin = False
            A.Origin = mvarMinY
        Else
            A.Min = 0
        End If


        If IsStacked Then
            A.Max = mvarStackedMaxY
        Else
            A.Max = mvarMaxY
        End If

        If IsStacked Then
            A.Min = mvarStackedMinY
        Else
            A.Min = mvarMinY
        End If


        ' MeasureFormatToUse is scaled according to this axis's Max.
        SetAxisFormats(A, Me.MeasureFormatToUse)
        A.Thickness = 1
        A.TickMajor = TickMarksEnum.Outside
        A.TickMinor = TickMarksEnum.Outside

        A.ScrollBar.Alignment = StringAlignment.Center
        A.ScrollBar.Appearance = CType(2, ScrollBarAppearanceEnum)
        A.ScrollBar.Buttons = CType(3, AxisScrollBarButtonFlags)
        A.ScrollBar.Max = A.Max
        A.ScrollBar.Min = A.Min
        A.ScrollBar.Scale = 1
        A.ScrollBar.Size = 10
        A.ScrollBar.Step = 0.1

        A.ScrollBar.Value = 0
        A.ScrollBar.Visible = False


        A = Nothing

        ' The right axis takes the _Series1 limits. Each axis picks its own K or M scale from its
        ' own Max, even though the base format is shared.
        Dim A2 As C1.Win.C1Chart.Axis
        A2 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2

        A2.AnnoMethod = AnnotationMethodEnum.Values
        A2.AnnoFormat = FormatEnum.NumericManual

        A2.AutoOrigin = True
        A2.AutoMajor = True
        A2.AutoMinor = True
        A2.AutoMin = True
        A2.AutoMax = False

        A2.Origin = 0
        A2.Compass = CompassEnum.East '        XYRIGHT
        A2.OnTop = False

        If mvarMinY_Series1 < 0 Then
            A2.Min = mvarMinY_Series1
            A2.AutoOrigin = False
            A2.Origin = mvarMinY_Series1
        Else
            A2.Min = 0
        End If

        If IsStacked Then
            A2.Max = mvarStackedMaxY_Series1
        Else
            A2.Max = mvarMaxY_Series1
        End If

        If IsStacked Then
            A2.Min = mvarStackedMinY_Series1
        Else
            A2.Min = mvarMinY_Series1
        End If
        Me.SetAxisFormats(A2, Me.MeasureFormatToUse)

        A2.Thickness = 1
        A2.TickMajor = TickMarksEnum.Outside
        A2.TickMinor = TickMarksEnum.Outside

        A2 = Nothing


    End Sub

#End Region

#End Region 'New Theme

#End Region 'Set Axis Old

#End Region 'Old Theme

End Class



End Namespace
