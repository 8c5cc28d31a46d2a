' Adds value labels to the C1Chart 2D chart held by mvarIQueryGraph2DStyle and, when group 0 is a
' pie, builds a companion pie in group 1 that carries category captions. AdjustPieChart first
' chooses a number format from the measure fields and mode flags, styles the default label once,
' then jumps by GoTo to one labelling routine: stacked-bar totals, first-series values, waterfall
' values, per-series values, or paired-measure labels. Values come from the two-dimensional Data
' array, indexed as row (series) by column (point) with the code treating both as starting at 1,
' from the chart's own series data, and from Grid row visibility. Every path, including the early
' exits and any exception swallowed by the outer Catch, reaches ExitBlock, so the pie companion is
' built even when no value labels are added. The method reads and writes shared class state such
' as FormatToUse, FormatsCollection and bFormats.
Imports C1.Win.C1Chart

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryGraph2DAllMember
    Inherits BaseObject

    ''' <summary>
    ''' Adds the labels, leaving the ones that already exist in place unless ShowDataValues is off.
    ''' The GoTo targets act as a dispatch table: each labelling block ends with GoTo Ipari, so
    ''' exactly one block adds value labels per call, and the code after ExitBlock always runs last.
    ''' </summary>
    Friend Sub AdjustPieChart()
        Try
            ' With values hidden, every existing label is removed and the labelling is skipped,
            ' but the jump to ExitBlock still lets a pie chart get its companion group and
            ' category labels.
            If Not mvarIQueryGraph2DStyle.ShowDataValues Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                GoTo ExitBlock
            End If
            ' PointCount is read from the first series, so an empty SeriesList throws here and the
            ' outer Catch sends control to ExitBlock without labels.
            Dim SeriesCount As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count
            Dim PointCount As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).PointData.Length
            ' Unstacked charts with many series and points would be crowded with labels, so none
            ' are added; stacked charts are never cut off by either size test.
            If SeriesCount > 50 AndAlso PointCount > 10 AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = False Then
                GoTo ExitBlock
            End If
            ' Example: 20 series of 16 points gives 320, above 300, so an unstacked chart gets no
            ' labels even though the first test (more than 50 series) did not apply.
            If (SeriesCount * PointCount) > 300 AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = False Then
                GoTo ExitBlock
            End If
            Dim TempTotal As Double = 0
            ' A measure-specific format wins over whatever FormatToUse held; the mode branches
            ' below may replace it again.
            If Not String.IsNullOrEmpty(MeasureFormatToUse) Then
                FormatToUse = MeasureFormatToUse
            End If
            ' All-measure mode builds one format per numeric measure so that each series can be
            ' formatted by its own measure in the per-series block under LbMeasures.
            If IsAllMeasure Then
                Dim sFormatsAll As String = ""
                Dim countAllMembs As Integer = 0
                If Not QueryMeasuresInMDX Is Nothing AndAlso QueryMeasuresInMDX.Count > 0 Then
                    Dim Measurea As QueryMeasure
                    For Each Measurea In QueryMeasuresInMDX
                        If Measurea.IsNumeric = True Then
                            ' Formats are joined with "||" and split again; a format string that
                            ' itself contains "||" yields extra entries, so the count check below
                            ' fails and bFormats is not set by this branch.
                            sFormatsAll = sFormatsAll & Measurea.FormatStringToUse & "||"
                            countAllMembs += 1
                        End If
                    Next
                    ' Drops the trailing "||". Example: formats "#,##0" and "0.0%" give
                    ' "#,##0||0.0%||", trimmed to "#,##0||0.0%", which splits into two entries.
                    ' With no numeric measure the string is empty, Substring throws, and the outer
                    ' Catch ends the labelling.
                    sFormatsAll = sFormatsAll.Substring(0, sFormatsAll.Length - 2)
                    FormatsCollection = Split(sFormatsAll, "||")
                    ' bFormats is only set when every numeric measure contributed exactly one
                    ' entry, so FormatsCollection(n) lines up with the n-th numeric measure.
                    If FormatsCollection.Length = countAllMembs Then
                        bFormats = True
                    End If
                End If
                ' The general fallback becomes the standard "n" numeric format (group separators,
                ' culture default decimals), used whenever a per-series format fails.
                FormatToUse = "n"
            ElseIf IsPairMeasure Then

                Dim sFormats As String = ""
                Dim countMembs As Integer = 0
                If Not QueryMeasuresInMDX Is Nothing AndAlso QueryMeasuresInMDX.Count > 0 Then
                    ' Pair mode labels each measure with its own format later; Measure1Format here
                    ' only serves as the common fallback.
                    FormatToUse = Measure1Format
                    bFormats = True
                End If
            ElseIf IfStacked Or IsWatterFalls Then
                Dim sFormats As String = ""
                Dim countMembs As Integer = 0
                If Not QueryMeasuresInMDX Is Nothing AndAlso QueryMeasuresInMDX.Count > 0 Then
                    FormatToUse = MeasureFormatToUse
                    ' With no explicit measure format, the first numeric measure whose caption
                    ' equals GraphUniqueName supplies it; if none matches, FormatToUse stays empty
                    ' and ToString uses the general format.
                    If String.IsNullOrEmpty(FormatToUse) Then
                        Dim measD As QueryMeasure
                        For Each measD In QueryMeasuresInMDX
                            If measD.IsNumeric = True AndAlso measD.MeasureCaption = GraphUniqueName Then
                                FormatToUse = measD.FormatStringToUse
                                Exit For
                            End If
                        Next
                    End If
                    ' This method sets bFormats but never clears it, so a True left by an earlier
                    ' call also steers the routing below.
                    bFormats = True
                End If
            End If
            ' Setting the default style once before any AddNewLabel call gives every label added
            ' by this method the same border, font and gradient; labels whose Style is changed
            ' later, such as the pie captions, override only those properties.
            With mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle
                With .Border
                    .BorderStyle = BorderStyleEnum.Solid
                    .Color = Color.SteelBlue
                    .Thickness = 1
                End With
                .Font = New Font("Tahoma", 8, FontStyle.Regular)
                .BackColor = Color.LightSteelBlue
                .BackColor2 = Color.WhiteSmoke
                .GradientStyle = GradientStyleEnum.DiagonalRight
                .ForeColor = Color.Black
            End With

            ' Routing order matters: stacked data, then paired measures, then waterfall, then the
            ' bFormats path are tested before the stacked-bar totals, so a waterfall that is also
            ' stacked goes to LbDatas, not to the waterfall block.
            If IfStacked AndAlso Not (IsPairMeasure) AndAlso Not (IsAllMeasure) Then
                GoTo LbDatas
            End If
            If IsPairMeasure AndAlso Not IsAllMeasure Then
                GoTo LbMeasures
            End If

            If IsWatterFalls Then
                GoTo LbtotqalsForWatterFalls
            End If

            ' The bFormats path first tries stacked-bar totals without hidden-row filtering; for
            ' any other chart it falls through from LbStandartForWatterFalls into LbMeasures,
            ' where the per-series formats are used.
            If bFormats Then
                GoTo LbStandartForWatterFalls
            End If


            ' Stacked bars get one total per point, placed above (or beside, when inverted) the
            ' topmost visible segment instead of one label per segment.
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).ChartType = Chart2DTypeEnum.Bar AndAlso _
               mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).Stacked Then

                TempTotal = 0
                Dim Index As Integer = 0
                Dim SkipIndex As Integer = 0
                Dim recCount As Integer = 0
                Dim i As Integer
                Dim j As Integer

                ' Outer loop runs over points (columns of Data), inner loop over series (rows);
                ' TempTotal and recCount restart for each point.
                For i = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                    SkipIndex = 0
                    TempTotal = 0
                    recCount = 0
                    For j = Data.GetLowerBound(0) To Data.GetUpperBound(0)
                        ' Data row j is shown by grid row Fixed - 1 + j, so with one fixed header
                        ' row, Data row 1 maps to grid row 1. Hidden rows neither add to the total
                        ' nor count in recCount.
                        If Not Grid Is Nothing AndAlso Grid.Rows(Grid.Rows.Fixed - 1 + j).Visible = False Then
                            GoTo LBSkipp
                        End If
                        recCount += 1
                        ' Example: a point whose rows hold 5, -2 and 4, all visible, gives
                        ' TempTotal 7 and recCount 3.
                        TempTotal += CDbl(Data.GetValue(j, i))
LBSkipp:
                    Next

                    With mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                        ' The label text is the sum, while the label's position is chosen below
                        ' from the signs of the individual segments.
                        .Text = TempTotal.ToString(FormatToUse)
                        If mvarIQueryGraph2DStyle.ShowInverted Then
                            .Compass = LabelCompassEnum.East
                        Else
                            .Compass = LabelCompassEnum.North
                        End If
                        .AttachMethod = AttachMethodEnum.DataIndex
                        .AttachMethodData.GroupIndex = 0
                        .AttachMethodData.PointIndex = Index
                        Dim DataSeriesesCnt As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).ChartData.SeriesList.Count
                        ' The column read here is Index + 1 and the row is upper minus lower bound
                        ' plus 1, which for bounds starting at 1 are column i and the last row.
                        ' Example: rows 5, -2, 4, all visible: total 7 ≥ 0, last row 4 > 0 and
                        ' visible, so the label goes on series recCount - 1 = 2, the top segment.
                        If TempTotal >= 0 AndAlso _
                           CDbl(Data.GetValue(Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1, Index + 1)) > 0 AndAlso _
                           (Grid Is Nothing OrElse Grid.Rows(Grid.Rows.Fixed - 1 + Data.GetUpperBound(0)).Visible = True) Then
                            .AttachMethodData.SeriesIndex = recCount - 1
                        ElseIf TempTotal < 0 AndAlso _
                            CDbl(Data.GetValue(Data.GetLowerBound(0), Index + 1)) < 0 AndAlso _
                            (Grid Is Nothing OrElse Grid.Rows(Grid.Rows.Fixed - 1 + Data.GetLowerBound(0)).Visible = True) Then
                            ' A negative total whose first row is negative attaches to series
                            ' lower bound minus 1, that is series 0 for a range starting at 1, the
                            ' segment drawn furthest below zero.
                            .AttachMethodData.SeriesIndex = Data.GetLowerBound(0) - 1
                        ElseIf TempTotal >= 0 Then
                            ' Scans rows from the last one down for the first positive visible
                            ' value; each non-positive row above it lowers recCount by one.
                            ' Example: rows 5, 3, -1: row 3 is not positive so recCount drops to
                            ' 2, row 2 is positive and visible, giving SeriesIndex 1. A hidden
                            ' positive row does not stop the scan and does not lower recCount.
                            Dim k1 As Integer = 0
                            Try
                                For k As Integer = Data.GetUpperBound(0) To Data.GetLowerBound(0) Step -1
                                    If CDbl(Data.GetValue(k, i)) > 0 Then
                                        ' Grid is used here without the Nothing test of the
                                        ' earlier checks; when Grid is Nothing the access throws
                                        ' and the Catch below supplies the index.
                                        If Grid.Rows(Grid.Rows.Fixed - 1 + k).Visible = True Then
                                            k1 = recCount
                                            Exit For
                                        Else
                                            k1 = recCount
                                        End If
                                    Else
                                        k1 = recCount
                                        recCount -= 1
                                    End If
                                Next
                                .AttachMethodData.SeriesIndex = k1 - 1
                            Catch
                                ' Falls back to series upper minus lower bound, which is the last
                                ' series for a row range starting at 1 (2 for rows 1 to 3).
                                .AttachMethodData.SeriesIndex = Data.GetUpperBound(0) - Data.GetLowerBound(0)
                            End Try
                        Else
                            ' Mirror of the positive scan for negative totals: rows are scanned
                            ' from the first one upward for the first negative visible value, with
                            ' non-negative rows lowering recCount.
                            Dim k1 As Integer = 0
                            Try
                                For k As Integer = Data.GetLowerBound(0) To Data.GetUpperBound(0)
                                    If CDbl(Data.GetValue(k, i)) < 0 Then
                                        If Grid.Rows(Grid.Rows.Fixed - 1 + k).Visible = True Then
                                            k1 = recCount
                                            Exit For
                                        Else
                                            k1 = recCount
                                        End If
                                    Else
                                        k1 = recCount
                                        recCount -= 1
                                    End If
                                Next
                                .AttachMethodData.SeriesIndex = k1 - 1
                            Catch
                                .AttachMethodData.SeriesIndex = Data.GetUpperBound(0) - Data.GetLowerBound(0)
                            End Try
                        End If
                        .Offset = 10 + SkipIndex
                        .Connected = True
                        .Visible = True
                    End With
                    Index += 1
                Next
                GoTo Ipari
            Else
                ' A chart that is not a stacked bar and not in stacked mode gets one label per
                ' plotted point; a stacked-mode chart falls through into LbDatas.
                If Not IfStacked Then
                    GoTo LbStandart
                End If
            End If
' Stacked or single-series data: one label per point, all taken from the plotted first series of
' group 0. The j loop runs once, so SeriesIndex is always 0.
LbDatas:
            For j As Integer = 1 To 1
                Dim PntIdx As Integer = 0
                For i As Integer = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                    ' The value comes from the chart's series, not from Data, and Y(i - 1) assumes
                    ' Data's point columns start at 1, so column 1 maps to chart point 0.
                    TempTotal = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).ChartData.SeriesList(0).Y(i - 1)
                    With mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                        .Text = TempTotal.ToString(FormatToUse)
                        Select Case mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).ChartType
                            ' Pie slices get radial labels; every other chart type puts the label
                            ' above the point, or to its right when the axes are inverted.
                            Case Chart2DTypeEnum.Pie
                                .Compass = LabelCompassEnum.Radial
                                .AttachMethod = AttachMethodEnum.DataIndex
                                .AttachMethodData.GroupIndex = 0
                                .AttachMethodData.PointIndex = PntIdx
                                .AttachMethodData.SeriesIndex = j - 1
                            Case Else
                                If mvarIQueryGraph2DStyle.ShowInverted Then
                                    .Compass = LabelCompassEnum.East
                                Else
                                    .Compass = LabelCompassEnum.North
                                End If
                                .AttachMethod = AttachMethodEnum.DataIndex
                                .AttachMethodData.GroupIndex = 0
                                .AttachMethodData.PointIndex = PntIdx
                                .AttachMethodData.SeriesIndex = j - 1
                        End Select
                        .Offset = 10
                        .Connected = True
                        .Visible = True
                    End With
                    PntIdx += 1
                Next i
            Next j
            GoTo Ipari
' Waterfall labels read group 1, where the code expects series 3 to hold the first and last bars
' and series 2 to hold the step values in between.
LbtotqalsForWatterFalls:
            For j As Integer = 1 To 1
                Dim PntIdx As Integer = 0
                For i As Integer = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                    ' The first and last columns are compared against 1 and the upper bound, so
                    ' they are the opening and closing bars only when columns start at 1.
                    If i = 1 Then
                        TempTotal = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).ChartData.SeriesList(3).Y(i - 1)
                    ElseIf i = Data.GetUpperBound(1) Then
                        TempTotal = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).ChartData.SeriesList(3).Y(i - 1)
                    Else
                        TempTotal = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).ChartData.SeriesList(2).Y(i - 1)
                    End If
                    With mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                        .Text = TempTotal.ToString(FormatToUse)
                        Dim idx As Integer = 0
                        Dim idxS As Integer = 0
                        Dim added As Boolean = False
                        ' For middle steps, the label is attached according to the sign of the
                        ' step and whether series 0 or 1 holds a non-zero value at that point;
                        ' negative steps in that case are attached by DataIndexY with a negative
                        ' offset.
                        If i <> 1 AndAlso i <> Data.GetUpperBound(1) Then
                            Dim LTemp As Double = 0
                            If TempTotal < 0 Then
                                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).ChartData.SeriesList(0).Y(i - 1) <> 0 Or _
                                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).ChartData.SeriesList(1).Y(i - 1) <> 0 Then
                                    idx = 0
                                    added = True
                                    idxS = 3
                                    .AttachMethod = AttachMethodEnum.DataIndexY
                                    .Offset = -10
                                Else
                                    idx = 0
                                    added = False
                                    idxS = 3
                                    .AttachMethod = AttachMethodEnum.DataIndex
                                    .Offset = 10
                                End If
                            Else
                                ' A positive step with a non-zero value in series 0 or 1 attaches
                                ' to group 1, series 0; otherwise to group 0, series 2.
                                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).ChartData.SeriesList(0).Y(i - 1) <> 0 Or _
                                            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).ChartData.SeriesList(1).Y(i - 1) <> 0 Then
                                    idx = 1
                                    added = False
                                    idxS = 0
                                    .AttachMethod = AttachMethodEnum.DataIndex
                                    .Offset = 10
                                Else
                                    idx = 0
                                    added = False
                                    idxS = 2
                                    .AttachMethod = AttachMethodEnum.DataIndex
                                    .Offset = 10
                                End If
                            End If

                        ElseIf i = Data.GetUpperBound(1) Then
                            ' The closing bar attaches to series 4 and the opening bar to series
                            ' 0, both in group 0.
                            idx = 0
                            added = False
                            idxS = 4
                            .AttachMethod = AttachMethodEnum.DataIndex
                            .Offset = 10
                        Else
                            idx = 0
                            added = False
                            idxS = 0
                            .AttachMethod = AttachMethodEnum.DataIndex
                            .Offset = 10
                        End If
                        ' For a pie the attach method is reset to DataIndex and the series index
                        ' to 0, overriding the waterfall choices above except the group index.
                        Select Case mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).ChartType
                            Case Chart2DTypeEnum.Pie
                                .Compass = LabelCompassEnum.Radial
                                .AttachMethod = AttachMethodEnum.DataIndex
                                .AttachMethodData.GroupIndex = idx
                                .AttachMethodData.PointIndex = PntIdx
                                .AttachMethodData.SeriesIndex = j - 1
                            Case Else
                                If mvarIQueryGraph2DStyle.ShowInverted Then
                                    .Compass = LabelCompassEnum.East
                                Else
                                    .Compass = LabelCompassEnum.North
                                End If
                                ' Bar labels are turned 90 degrees, and the waterfall's chosen
                                ' series index is used in place of j - 1.
                                .Style.Rotation = RotationEnum.Rotate90
                                .AttachMethodData.GroupIndex = idx
                                .AttachMethodData.PointIndex = PntIdx
                                .AttachMethodData.SeriesIndex = idxS
                        End Select
                        .Connected = True
                        .Visible = True
                    End With
                    PntIdx += 1
                Next i
            Next j
            GoTo Ipari
' One label per point of every series in group 0, formatted with the single FormatToUse.
LbStandart:
            Dim sLegend As String = ""
            For j As Integer = 1 To mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).ChartData.SeriesList.Count
                Dim PntIdx As Integer = 0
                For i As Integer = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                    ' Data's value is overwritten two lines below by the plotted point's Y, so the
                    ' label always shows what the chart draws, even when the series holds
                    ' different numbers than Data.
                    TempTotal = Data.GetValue(j, i)
                    With mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                        ' PointData holds the points as PointF values; series j - 1 and point i -
                        ' 1 map Data's 1-based indices to the chart's 0-based ones.
                        Dim pnt As System.Drawing.PointF = CType(mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).ChartData.SeriesList(j - 1).PointData(i - 1), System.Drawing.PointF)
                        TempTotal = pnt.Y
                        .Text = TempTotal.ToString(FormatToUse)
                        Select Case mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).ChartType
                            Case Chart2DTypeEnum.Pie
                                .Compass = LabelCompassEnum.Radial
                                .AttachMethod = AttachMethodEnum.DataIndex
                                .AttachMethodData.GroupIndex = 0
                                .AttachMethodData.PointIndex = PntIdx
                                .AttachMethodData.SeriesIndex = j - 1
                            Case Else
                                If mvarIQueryGraph2DStyle.ShowInverted Then
                                    .Compass = LabelCompassEnum.East
                                Else
                                    .Compass = LabelCompassEnum.North
                                End If
                                .AttachMethod = AttachMethodEnum.DataIndex
                                .AttachMethodData.GroupIndex = 0
                                .AttachMethodData.PointIndex = PntIdx
                                .AttachMethodData.SeriesIndex = j - 1
                        End Select
                        .Offset = 10
                        .Connected = True
                        .Visible = True
                    End With
                    PntIdx += 1
                Next i
            Next j
            GoTo Ipari

' Same stacked-bar totals as the first block, but every row counts regardless of Grid visibility,
' and the text prefers a fixed "#,#0.00" pattern over FormatToUse.
LbStandartForWatterFalls:
            TempTotal = 0
            Dim Indx As Integer = 0
            Dim SkipInd As Integer = 0
            Dim ii As Integer
            Dim jj As Integer
            ' For any chart that is not a stacked bar, control falls through to LbMeasures, where
            ' per-series formats are applied.
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).ChartType = Chart2DTypeEnum.Bar AndAlso _
               mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).Stacked Then
                For ii = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                    SkipInd = 0
                    TempTotal = 0
                    For jj = Data.GetLowerBound(0) To Data.GetUpperBound(0)
                        TempTotal += CDbl(Data.GetValue(jj, ii))
                    Next
                    With mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                        Try
                            .Text = TempTotal.ToString("#,#0.00")
                        Catch Ex As Exception
                            .Text = TempTotal.ToString(FormatToUse)
                        End Try
                        If mvarIQueryGraph2DStyle.ShowInverted Then
                            .Compass = LabelCompassEnum.East
                        Else
                            .Compass = LabelCompassEnum.North
                        End If
                        .AttachMethod = AttachMethodEnum.DataIndex
                        .AttachMethodData.GroupIndex = 0
                        .AttachMethodData.PointIndex = Indx
                        ' A non-negative total whose last row is positive goes on series upper
                        ' minus lower bound, the top segment when rows start at 1.
                        If TempTotal >= 0 AndAlso CDbl(Data.GetValue(Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1, Indx + 1)) > 0 Then
                            .AttachMethodData.SeriesIndex = Data.GetUpperBound(0) - Data.GetLowerBound(0)
                        ElseIf TempTotal < 0 AndAlso CDbl(Data.GetValue(Data.GetLowerBound(0), Indx + 1)) < 0 Then
                            .AttachMethodData.SeriesIndex = Data.GetLowerBound(0) - 1
                        ElseIf TempTotal >= 0 Then
                            ' Scans from the last row down for the first positive value; k1 is the
                            ' row reached, so SeriesIndex is that row minus 1. Example: rows 5, 3,
                            ' -1 stop at row 2, giving SeriesIndex 1. With no positive row the
                            ' scan ends at the first row, giving its index minus 1.
                            Dim k1 As Integer = 0
                            Try
                                For k As Integer = Data.GetUpperBound(0) To Data.GetLowerBound(0) Step -1
                                    If CDbl(Data.GetValue(k, ii)) > 0 Then
                                        k1 = k
                                        Exit For
                                    End If
                                    k1 = k
                                Next
                                .AttachMethodData.SeriesIndex = k1 - 1
                            Catch
                                .AttachMethodData.SeriesIndex = Data.GetUpperBound(0) - Data.GetLowerBound(0)
                            End Try
                        Else
                            ' Negative counterpart: rows are scanned upward for the first negative
                            ' value, and its row minus 1 becomes the series index.
                            Dim k1 As Integer = 0
                            Try
                                For k As Integer = Data.GetLowerBound(0) To Data.GetUpperBound(0)
                                    If CDbl(Data.GetValue(k, ii)) < 0 Then
                                        k1 = k
                                        Exit For
                                    End If
                                    k1 = k
                                Next
                                .AttachMethodData.SeriesIndex = k1 - 1
                            Catch
                                .AttachMethodData.SeriesIndex = Data.GetUpperBound(0) - Data.GetLowerBound(0)
                            End Try
                        End If
                        .Offset = 10 + SkipInd
                        .Connected = True
                        .Visible = True
                    End With
                    Indx += 1
                Next
                GoTo Ipari
            End If
' Reached directly in pair mode, or by falling through from the bFormats path when the chart is
' not a stacked bar; iCou counts series so each series can pick its own format.
LbMeasures:
            Dim iCou As Integer = 0

            If IsPairMeasure Then

                ' Without IsMeasureAsLabel, the two measure labels are placed above or below their
                ' points depending on which value stands higher once both are put on a common
                ' scale.
                If Not IsMeasureAsLabel Then

                    iCou = 0
                    Dim MaxY As Double = 0
                    Dim MaxY2 As Double = 0
                    Dim tOffset As Double = 0
                    Dim MinY As Double = 0
                    Dim MinY2 As Double = 0
                    Dim MiYS As Double = 0
                    Dim MiY2 As Double = 0
                    Dim MaxYS As Double = 0
                    Dim MaYTemp As Double = 0
                    Dim rat As Double = 0
                    Dim Total As Double = 0
                    Dim Total2 As Double = 0
                    ' The two measures are plotted on separate axes: measure 1 in group 0 against
                    ' AxisY, measure 2 in group 1 against AxisY2.
                    MaxY = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max
                    MaxY2 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Max
                    MinY = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Min
                    MinY2 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Min
                    If MinY < 0 Then
                        MiYS = MinY * -1
                    End If
                    If MinY2 < 0 Then
                        MiY2 = MinY2 * -1
                    End If
                    ' MiYS and MiY2 are the amounts needed to lift each axis minimum to zero, and
                    ' 0 when that minimum is not negative.
                    MaxYS = MaxY - MinY
                    MaYTemp = MaxY2 - MinY2
                    ' rat converts a height on AxisY into AxisY2 units. Example: AxisY from -10 to
                    ' 90 (range 100) and AxisY2 from 0 to 1000 (range 1000) give rat = 10.
                    rat = MaYTemp / MaxYS
                    Dim value1 As Double = 0
                    For i As Integer = 1 To 1
                        Dim PntIdx As Integer = 0
                        For j As Integer = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                            ' Measure rows are read at index + 1, so Measure1index and
                            ' Measure2index are 0-based positions into Data's 1-based rows.
                            TempTotal = Data.GetValue(Measure1index + 1, j)
                            Total = Data.GetValue(Measure2index + 1, j)
                            Dim label1 As Label = mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                            Dim label2 As Label = mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                            Try
                                label1.Text = TempTotal.ToString(Measure1Format)
                                label2.Text = Total.ToString(Measure2Format)
                            Catch ex As Exception
                                label1.Text = TempTotal.ToString(FormatToUse)
                                label2.Text = Total.ToString(FormatToUse)
                            End Try
                            ' Continuing the example: measure 1 = 40 gives (40 + 10) * 10 = 500
                            ' and measure 2 = 300 gives 300; 500 is not below 300, so measure 1's
                            ' label goes North (East when inverted) and measure 2's label goes
                            ' South (West).
                            If ((TempTotal + MiYS) * rat) < (Total + MiY2) Then
                                If mvarIQueryGraph2DStyle.ShowInverted Then
                                    label1.Compass = LabelCompassEnum.West
                                    label2.Compass = LabelCompassEnum.East
                                Else
                                    label1.Compass = LabelCompassEnum.South
                                    label2.Compass = LabelCompassEnum.North
                                End If
                            Else
                                If mvarIQueryGraph2DStyle.ShowInverted Then
                                    label1.Compass = LabelCompassEnum.East
                                    label2.Compass = LabelCompassEnum.West
                                Else
                                    label1.Compass = LabelCompassEnum.North
                                    label2.Compass = LabelCompassEnum.South
                                End If
                            End If

                            ' Each point gets two labels: measure 1 on group 0 series 0, measure 2
                            ' on group 1 series 0.
                            label1.AttachMethod = AttachMethodEnum.DataIndex
                            label1.AttachMethodData.GroupIndex = 0
                            label1.AttachMethodData.PointIndex = PntIdx
                            label1.AttachMethodData.SeriesIndex = i - 1
                            label2.AttachMethod = AttachMethodEnum.DataIndex
                            label2.AttachMethodData.GroupIndex = 1
                            label2.AttachMethodData.PointIndex = PntIdx
                            label2.AttachMethodData.SeriesIndex = 0
                            label1.Offset = 10
                            label1.Connected = True
                            label1.Visible = True
                            label2.Offset = 10
                            label2.Connected = True
                            label2.Visible = True
                            PntIdx += 1
                        Next j
                        iCou += 1
                    Next i
                    iCou = 0
                Else
                    ' With IsMeasureAsLabel set, the positions are fixed: measure 1 always above
                    ' (East when inverted) and measure 2 always below (West), with no scale
                    ' comparison.
                    iCou = 0
                    Dim MaxY As Double = 0
                    Dim MaxY2 As Double = 0
                    Dim tOffset As Double = 0
                    Dim MinY As Double = 0
                    Dim MinY2 As Double = 0
                    Dim MiYS As Double = 0
                    Dim MiY2 As Double = 0
                    Dim MaxYS As Double = 0
                    Dim MaYTemp As Double = 0
                    Dim rat As Double = 0
                    Dim Total As Double = 0
                    Dim Total2 As Double = 0

                    MaxY = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max
                    MaxY2 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Max
                    MinY = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Min
                    MinY2 = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Min
                    If MinY < 0 Then
                        MiYS = MinY * -1
                    End If
                    If MinY2 < 0 Then
                        MiY2 = MinY2 * -1
                    End If
                    MaxYS = MaxY - MinY
                    MaYTemp = MaxY2 - MinY2

                    ' The axis values read above do not affect placement in this branch.
                    rat = 1

                    Dim Temp As Double = 0
                    For i As Integer = 1 To 1
                        Dim PntIdx As Integer = 0
                        For j As Integer = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                            TempTotal = Data.GetValue(Measure1index + 1, j)
                            Temp = Data.GetValue(Measure2index + 1, j)
                            Dim label1 As Label = mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                            Dim label2 As Label = mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                            ' If either measure format is rejected by ToString, both labels fall
                            ' back to FormatToUse together.
                            Try
                                label1.Text = TempTotal.ToString(Measure1Format)
                                label2.Text = Temp.ToString(Measure2Format)
                            Catch ex As Exception
                                label1.Text = TempTotal.ToString(FormatToUse)
                                label2.Text = Temp.ToString(FormatToUse)
                            End Try


                            If mvarIQueryGraph2DStyle.ShowInverted Then
                                label1.Compass = LabelCompassEnum.East
                                label2.Compass = LabelCompassEnum.West
                            Else
                                label1.Compass = LabelCompassEnum.North
                                label2.Compass = LabelCompassEnum.South
                            End If

                            label1.AttachMethod = AttachMethodEnum.DataIndex
                            label1.AttachMethodData.GroupIndex = 0
                            label1.AttachMethodData.PointIndex = PntIdx
                            label1.AttachMethodData.SeriesIndex = i - 1
                            label2.AttachMethod = AttachMethodEnum.DataIndex
                            label2.AttachMethodData.GroupIndex = 1
                            label2.AttachMethodData.PointIndex = PntIdx
                            label2.AttachMethodData.SeriesIndex = 0
                            label1.Offset = 10
                            label1.Connected = True
                            label1.Visible = True
                            label2.Offset = 10
                            label2.Connected = True
                            label2.Visible = True
                            PntIdx += 1
                        Next j
                        iCou += 1
                    Next i
                    iCou = 0
                End If
            Else

                ' Per-series labels: series j uses FormatsCollection(iCou), where iCou grows by
                ' one per series, so series 1 takes the first numeric measure's format. Example:
                ' formats "c", "p", "n" make series 2 show percentages.
                For j As Integer = 1 To mvarDataSeries
                    Dim PntIdx As Integer = 0
                    For i As Integer = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                        TempTotal = Data.GetValue(j, i)

                        With mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                            Try
                                ' When FormatsCollection is Nothing or shorter than the series
                                ' count, the exception falls back to FormatToUse for that label
                                ' only.
                                .Text = TempTotal.ToString(FormatsCollection(iCou))
                            Catch
                                .Text = TempTotal.ToString(FormatToUse)
                            End Try

                            Select Case mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).ChartType
                                Case Chart2DTypeEnum.Pie
                                    .Compass = LabelCompassEnum.Radial
                                    .AttachMethod = AttachMethodEnum.DataIndex
                                    .AttachMethodData.GroupIndex = 0
                                    .AttachMethodData.PointIndex = PntIdx
                                    .AttachMethodData.SeriesIndex = j - 1
                                Case Else
                                    If mvarIQueryGraph2DStyle.ShowInverted Then
                                        .Compass = LabelCompassEnum.East
                                    Else
                                        .Compass = LabelCompassEnum.North
                                    End If
                                    .AttachMethod = AttachMethodEnum.DataIndex
                                    .AttachMethodData.GroupIndex = 0
                                    .AttachMethodData.PointIndex = PntIdx
                                    .AttachMethodData.SeriesIndex = j - 1
                            End Select
                            .Offset = 10
                            .Connected = True
                            .Visible = True
                        End With
                        PntIdx += 1
                    Next i
                    iCou += 1
                Next j
            End If

' Any exception in the labelling blocks ends up in this empty Catch, which keeps the labels
' already added and continues at ExitBlock.
Ipari:
        Catch
        End Try
ExitBlock:
        ' Runs on every path; only a pie in group 0 gets the companion pie in group 1, whose type
        ' and 3D setting follow group 0.
        If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(0).ChartType = Chart2DTypeEnum.Pie Then
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).ChartType = Chart2DTypeEnum.Pie
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).Use3D = mvarIQueryGraph2DStyle.Show3D
            Try
                ' Both arrays hold mvarDataPoints entries; when mvarDataPoints is 0 they are
                ' empty, and each new series in group 1 is given no points.
                Dim arrX(mvarDataPoints - 1) As Double
                Dim arrY(mvarDataPoints - 1) As Double
                ' X runs 1 to mvarDataPoints and Y is a constant 1, so every point index of group
                ' 1 gets the same value.
                For i As Integer = 1 To mvarDataPoints
                    arrX(i - 1) = i
                    arrY(i - 1) = 1
                Next i
                Dim series As ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).ChartData.SeriesList.AddNewSeries
                '''' COPY IN THE DATA
                series.X.CopyDataIn(arrX)
                series.Y.CopyDataIn(arrY)
                series.LegendEntry = False
                series.LineStyle.Color = Color.Transparent
                ' The second series reuses the same arrays, refilled with Y = 100, so at every
                ' point index the two series stand at 1 and 100.
                series = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).ChartData.SeriesList.AddNewSeries

                For i As Integer = 1 To mvarDataPoints
                    arrX(i - 1) = i
                    arrY(i - 1) = 100
                Next i
                series.X.CopyDataIn(arrX)
                series.Y.CopyDataIn(arrY)
                series.LegendEntry = False
                series.LineStyle.Color = Color.Transparent
                ' The group is rotated to start at 270 degrees and drawn without outlines;
                ' together with the transparent line colours, only the captions below are meant to
                ' be read from it.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).Pie.OtherOffset = 10
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).Pie.Start = 270
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).ShowOutline = False
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group(1).Visible = True

                ' One bold caption per point is attached under group 1's first series; points
                ' beyond DataLabels.Count get no caption, and any exception here is absorbed by
                ' the Catch that follows, leaving earlier captions in place.
                If Not DataLabels Is Nothing Then
                    Dim lbl As Label
                    For i As Integer = 0 To mvarDataPoints - 1
                        If i < DataLabels.Count Then
                            lbl = mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                            lbl.Text = DataLabels(i).Value
                            lbl.Compass = LabelCompassEnum.South
                            lbl.AttachMethod = AttachMethodEnum.DataIndex
                            lbl.AttachMethodData.GroupIndex = 1
                            lbl.AttachMethodData.PointIndex = i
                            lbl.AttachMethodData.SeriesIndex = 0
                            lbl.Offset = 10
                            ' Captions are not connected to their points, unlike the value labels,
                            ' and keep horizontal text even though the default style applies to
                            ' them.
                            lbl.Connected = False
                            lbl.Style.Font = New Font("Tahoma", 8, FontStyle.Bold)
                            lbl.Style.Rotation = RotationEnum.Rotate0
                            lbl.Visible = True
                        End If
                    Next
                End If
            Catch
            End Try
        End If
    End Sub
End Class
End Namespace
