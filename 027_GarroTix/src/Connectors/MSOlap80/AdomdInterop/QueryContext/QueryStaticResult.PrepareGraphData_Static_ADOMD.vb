' Turns the static report's cell array into chart series: one graph member per query measure, each
' filled from the cells whose measure caption matches its graph name, then an optional combined
' graph and a pair graph for the first two numeric measures. MeasureAxisPosition picks whether
' mvarDataArray is walked with measures across columns (0) or down rows (1), and each matching
' cell also feeds GetDrillElementsForDisplay_ADOMD labels into the member. Members are built in a
' fixed order: per-measure graphs, then the combined one, whose style, labels and data the pair
' graph copies. All results live in the shared QueryGraph2DAllMembers collection, which is cleared
' on entry.
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
  Implements ITableResult

#Region "Variables"
#End Region

#Region "Functions"

  ''' <summary>
  ''' Fills QueryGraph2DAllMembers from mvarDataArray; MyGridControl is only passed on to the label
  ''' lookups.
  ''' </summary>
  Private Sub PrepareGraphData_Static_ADOMD(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
    ' Clearing first means an early exit below leaves an empty collection rather than graphs from
    ' an earlier run.
    If QueryGraph2DAllMembers IsNot Nothing Then
      QueryGraph2DAllMembers.Clear()
    End If

    ' Any missing or empty hierarchy or data array ends the method with no graphs at all.
    If ColumnHeirarchies Is Nothing Then Exit Sub
    If ColumnHeirarchies.Count <= 0 Then Exit Sub

    If RowHeirarchies Is Nothing Then Exit Sub
    If RowHeirarchies.Count <= 0 Then Exit Sub

    If DataArray Is Nothing Then Exit Sub
    If DataArray.Length <= 0 Then Exit Sub

    If Not (QueryMeasures Is Nothing) AndAlso QueryMeasures.Count > 0 Then
      ' Each member starts empty and copies the result-level trend, forecast, average, min/max,
      ' Pareto, deviation and waterfall settings; its data is filled per axis case below.
      For Each QMesaure As QueryMeasure In QueryMeasures
        Dim MeasureName As String = QMesaure.MeasureName
        'Prepare new empty Query2DGraph
        Dim QMyGraph2dMember As New QueryGraph2DAllMember(MeasureName)
        QMyGraph2dMember.MeasureFormat = QMesaure.FormatStringOriginal
        QMyGraph2dMember.MeasureFormatToUse = QMesaure.FormatStringToUse
        QMyGraph2dMember.DoWeHaveTrends = DoWeHaveTrends
        QMyGraph2dMember.ForecastPeriod = ForecastPeriods
        QMyGraph2dMember.ForecastType = ForecastType
        QMyGraph2dMember.DoWeHaveAverage = DoWeHaveAverage
        QMyGraph2dMember.DoWeHaveMax = DoWeHaveMax
        QMyGraph2dMember.DoWeHaveMin = DoWeHaveMin
        QMyGraph2dMember.QueryMeasuresInMDX = QueryMeasures
        QMyGraph2dMember.IsAllMeasure = False
        QMyGraph2dMember.IsPairMeasure = False
        QMyGraph2dMember.IsPareto = Pareto
        QMyGraph2dMember.IsStDev = StDev
        QMyGraph2dMember.IsWatterFalls = WatterFalls
        ' The reference-line helper returns the member to keep, so its result replaces the local
        ' variable before it is added.
        QMyGraph2dMember = FillQueryGraphMember_ReferenceLine(QMyGraph2dMember)
        Dim IdxItem As Integer = QueryGraph2DAllMembers.Add(QMyGraph2dMember, True)
      Next
    End If
    If QueryGraph2DAllMembers Is Nothing Then Exit Sub
    If QueryGraph2DAllMembers.Count <= 0 Then Exit Sub

    ' The panel's fixed counts give the row (case 0) or column (case 1) in which matching measure
    ' cells are counted to size each member's data.
    Dim PanelFixedRowCount As Integer = mvarQueryStaticReportPanel.FixedRowCount
    Dim PanelFixedColumnCount As Integer = mvarQueryStaticReportPanel.FixedColumnCount


    ' Only positions 0 and 1 fill data; any other value leaves the members sized and labelled by
    ' nothing.
    Select Case MeasureAxisPosition
      Case 0
        For Each QMyGraph2dMember As QueryGraph2DAllMember In QueryGraph2DAllMembers
          Dim RowCount As Integer = 0
          Dim ColumnCount As Integer = 0

          ' Counts matching columns in one row, case-insensitively; e.g. 3 of 6 columns captioned
          ' like the graph name give ColumnCount 3, and with rows 0..4 the call below is
          ' PrepareDataArray(5, 3).
          For ColIndex As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
            Dim Cell As Solutions.QueryStaticReportCell = CType(mvarDataArray.GetValue(PanelFixedRowCount, ColIndex), Solutions.QueryStaticReportCell)
            If Cell.CellMeasureCaption.ToUpper.Equals(QMyGraph2dMember.GraphName.ToUpper) Then
              ColumnCount += 1
            End If
          Next
          RowCount = mvarDataArray.GetUpperBound(0) - mvarDataArray.GetLowerBound(0) + 1
          QMyGraph2dMember.PrepareDataArray(RowCount, ColumnCount)

          Dim NewData As Array
          NewData = QMyGraph2dMember.Data

          Dim ThemeCounter As Integer = 0
          Dim DataCounter As Integer = 0

          ' Shifts array column J into the column space GetDrillElementsForDisplay_ADOMD expects;
          ' with lower bound 0 and FixedColumnCount 2, J=0 is passed as 2.
          Dim OffsetToDraggedElements As Integer = FixedColumnCount - mvarDataArray.GetLowerBound(1)

          ' Every array row becomes one theme, numbered from 1, whether or not it holds a matching
          ' cell.
          For I As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
            ThemeCounter += 1
            DataCounter = 0
            For J As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
              Dim QCell As Solutions.QueryStaticReportCell = CType(mvarDataArray.GetValue(I, J), Solutions.QueryStaticReportCell)
              If QCell.CellMeasureCaption.ToUpper.Equals(QMyGraph2dMember.GraphName.ToUpper) Then
                DataCounter += 1

                ' The slot is zeroed first so a non-numeric cell still leaves 0 rather than an
                ' earlier value.
                NewData.SetValue(0, ThemeCounter, DataCounter)
                If CommonRoutines.IsNumericVariant(QCell.CellValue) Then

                  ' Values are clamped to the chartable range: -1.5E+308 becomes 0, not -1E+308,
                  ' while 1.5E+308 becomes 1E+308.
                  If CType(QCell.CellValue, Double) < -1.0E+308 Then
                    NewData.SetValue(0, ThemeCounter, DataCounter)
                  ElseIf CType(QCell.CellValue, Double) > 1.0E+308 Then
                    NewData.SetValue(1.0E+308, ThemeCounter, DataCounter)
                  Else
                    NewData.SetValue(CType(QCell.CellValue, Double), ThemeCounter, DataCounter)
                  End If

                End If
                ' Mode 0 tells PrepareGraphLabels the labels come from a column-oriented walk.
                QMyGraph2dMember.PrepareGraphLabels(GetDrillElementsForDisplay_ADOMD(MyGridControl, I, J + OffsetToDraggedElements), 0, "")
              End If
            Next
          Next
          ' The filled array is handed back to the member, which stores it as its series data.
          QMyGraph2dMember.UpdateDataArray(NewData)
        Next

      Case 1
        For Each QMyGraph2dMember As QueryGraph2DAllMember In QueryGraph2DAllMembers
          Dim RowCount As Integer = 0
          Dim ColumnCount As Integer = 0

          For RowIndex As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
            ' Here matching rows are counted in the panel's fixed column and every column is kept,
            ' the transpose of case 0.
            Dim Cell As Solutions.QueryStaticReportCell = CType(mvarDataArray.GetValue(RowIndex, PanelFixedColumnCount), Solutions.QueryStaticReportCell)
            If Cell.CellMeasureCaption.ToUpper = QMyGraph2dMember.GraphName.ToUpper Then
              RowCount += 1
            End If
          Next
          ColumnCount = mvarDataArray.GetUpperBound(1) - mvarDataArray.GetLowerBound(1) + 1
          QMyGraph2dMember.PrepareDataArray(RowCount, ColumnCount)

          Dim NewData As Array
          NewData = QMyGraph2dMember.Data

          Dim ThemeCounter As Integer = 0
          Dim DataCounter As Integer = 0
          For J As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
            DataCounter = 0
            ' ThemeCounter only advances for rows that contain at least one matching cell, so rows
            ' of other measures do not leave empty themes.
            Dim BreakFlag As Boolean = False
            For I As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
              Dim Cell As Solutions.QueryStaticReportCell = CType(mvarDataArray.GetValue(J, I), Solutions.QueryStaticReportCell)
              If Cell.CellMeasureCaption.ToUpper = QMyGraph2dMember.GraphName.ToUpper Then
                If Not BreakFlag Then
                  BreakFlag = True
                  ThemeCounter += 1
                End If

                DataCounter += 1
                NewData.SetValue(0, ThemeCounter, DataCounter)

                If CommonRoutines.IsNumericVariant(Cell.CellValue) Then
                  If CType(Cell.CellValue, Double) < -1.0E+308 Then
                    NewData.SetValue(0, ThemeCounter, DataCounter)
                  ElseIf CType(Cell.CellValue, Double) > 1.0E+308 Then
                    NewData.SetValue(1.0E+308, ThemeCounter, DataCounter)
                  Else
                    NewData.SetValue(CType(Cell.CellValue, Double), ThemeCounter, DataCounter)
                  End If
                End If

                ' Unlike case 0, the array column is passed without an offset and labels use mode
                ' 1.
                QMyGraph2dMember.PrepareGraphLabels(GetDrillElementsForDisplay_ADOMD(MyGridControl, J, I), 1, "")
              End If
            Next

          Next

          QMyGraph2dMember.UpdateDataArray(NewData)
        Next

    End Select

    ' The combined graph only makes sense over two or more members; any exception here ends the
    ' step silently and the per-measure graphs already built stay.
    Try
      ' PrepareGraph2dAll_Static_ADOMD returns the new member through its ByRef argument and may
      ' leave it Nothing.
      If QueryGraph2DAllMembers.Count > 1 Then
        Dim QMyGraph2dAll As QueryGraph2DAllMember = Nothing
        PrepareGraph2dAll_Static_ADOMD(MyGridControl, QMyGraph2dAll)
        If Not QMyGraph2dAll Is Nothing Then
          QMyGraph2dAll.QueryMeasuresInMDX = QueryMeasures
          QMyGraph2dAll.IsAllMeasure = True
          QMyGraph2dAll.IsPairMeasure = False
          QMyGraph2dAll = FillQueryGraphMember_ReferenceLine(QMyGraph2dAll)
          QueryGraph2DAllMembers.Add(QMyGraph2dAll, True)
        End If
      End If
    Catch ex As Exception
    End Try

    Try
      If QueryGraph2DAllMembers.Count > 0 Then
        Dim QPairMeasureGraphMember As QueryGraph2DAllMember
        Dim AreWePair As Boolean = False
        Dim NeumericMeasureCount As Integer = 0


        'Check is There Two  or more numeric Measure
        For Each QMeas As QueryMeasure In QueryMeasures
          ' Only numeric measures that did not fail can be paired; with fewer than two the method
          ' ends here.
          If QMeas.IsNumeric AndAlso Not QMeas.IsFailedMeasure Then NeumericMeasureCount += 1
        Next
        If NeumericMeasureCount < 2 Then Exit Sub

        'Check is There Two numeric Measure
        Dim QNewMeasures As New QueryMeasures
        QPairMeasureGraphMember = Nothing
        ' QNewMeasures uses the same filter as the count above, so it holds at least two items and
        ' Item(0)/Item(1) below are valid.
        If QueryMeasures.Count > 1 Then
          For Each QMeas As QueryMeasure In QueryMeasures
            If Not QMeas.IsFailedMeasure AndAlso QMeas.IsNumeric Then
              QNewMeasures.Add(QMeas)
            End If
          Next
        Else
          Exit Sub
        End If

        ' The pair is named from the first two qualifying captions, e.g. "P - Sales,Cost".
        QPairMeasureGraphMember = New QueryGraph2DAllMember("P - " & QNewMeasures.Item(0).MeasureCaption & "," & QNewMeasures.Item(1).MeasureCaption)

        ' Only the first combined (IsAllMeasure) graph is used as the source; without one the pair
        ' member keeps no copied data or labels.
        For Each QGraph As QueryGraph2DAllMember In QueryGraph2DAllMembers
          If QGraph.IsAllMeasure Then
            Dim CopyQGraph2DStyle = QGraph.IQueryGraph2DStyle

            QPairMeasureGraphMember.IQueryGraph2DStyle = CopyQGraph2DStyle

            For I As Integer = 0 To QGraph.LegendLabels.Count - 1
              QPairMeasureGraphMember.LegendLabels.Add(QGraph.LegendLabels(I))
            Next

            For J As Integer = 0 To QGraph.DataLabels.Count - 1
              QPairMeasureGraphMember.DataLabels.Add(QGraph.DataLabels(J))
            Next

            For K As Integer = 0 To QGraph.Groups.Count - 1
              QPairMeasureGraphMember.Groups.Add(QGraph.Groups(K))
            Next

            For L As Integer = 0 To QGraph.GroupSetters.Count - 1
              QPairMeasureGraphMember.GroupSetters.Add(QGraph.GroupSetters(L))
            Next

            QPairMeasureGraphMember.UpdateDataArray(QGraph.Data)
            QPairMeasureGraphMember.DoWeHaveAverage = QGraph.DoWeHaveAverage
            QPairMeasureGraphMember.DoWeHaveMax = QGraph.DoWeHaveMax
            QPairMeasureGraphMember.DoWeHaveMin = QGraph.DoWeHaveMin
            QPairMeasureGraphMember.DoWeHaveTrends = QGraph.DoWeHaveTrends
            QPairMeasureGraphMember.ForecastPeriod = QGraph.ForecastPeriod
            QPairMeasureGraphMember.ForecastType = QGraph.ForecastType

            For I As Integer = 0 To QGraph.LegendLabels.Count - 1
              QPairMeasureGraphMember.LegendLabels.Add(QGraph.LegendLabels(I))
            Next

            ' All three branches end with QueryMeasuresInMDX holding exactly the result's
            ' QueryMeasures in order.
            If QPairMeasureGraphMember.QueryMeasuresInMDX Is Nothing Then
              QPairMeasureGraphMember.QueryMeasuresInMDX = New QueryMeasures
              For Each QMeasur As QueryMeasure In QueryMeasures
                QPairMeasureGraphMember.QueryMeasuresInMDX.Add(QMeasur)
              Next
            Else
              If QPairMeasureGraphMember.QueryMeasuresInMDX.Count < 1 Then
                For Each QMeasur As QueryMeasure In QueryMeasures
                  QPairMeasureGraphMember.QueryMeasuresInMDX.Add(QMeasur)
                Next

              Else
                QPairMeasureGraphMember.QueryMeasuresInMDX.Clear()
                For Each QMeasur As QueryMeasure In QueryMeasures
                  QPairMeasureGraphMember.QueryMeasuresInMDX.Add(QMeasur)
                Next
              End If
            End If
            Exit For
          End If
        Next

        QPairMeasureGraphMember.IsAllMeasure = False
        QPairMeasureGraphMember.IsPairMeasure = True

        QPairMeasureGraphMember.IsItScatter = ScatterGraph
        QPairMeasureGraphMember.IsMeasureAsLabel = MeasureAsLabel
        QPairMeasureGraphMember = FillQueryGraphMember_ReferenceLine(QPairMeasureGraphMember)

        ' Formats, unique names and indexes all refer to the same two measures, in pair order.
        QPairMeasureGraphMember.Measure1Format = QNewMeasures.Item(0).FormatStringOriginal
        QPairMeasureGraphMember.Measure2Format = QNewMeasures.Item(1).FormatStringOriginal
        QPairMeasureGraphMember.Measure1UniqueName = QNewMeasures.Item(0).MeasureName
        QPairMeasureGraphMember.Measure2UniqueName = QNewMeasures.Item(1).MeasureName
        ' The two captions are joined with "||||" so they can be split apart again.
        QPairMeasureGraphMember.PairMeasureNames = QNewMeasures.Item(0).MeasureCaption & _
                                                   "||||" & _
                                                   QNewMeasures.Item(1).MeasureCaption

        Dim M1Idx As Integer = -1
        Dim M2Idx As Integer = -1

        Dim OriginalIndex As Integer = 0
        ' Each index is the first position in QueryMeasures whose MeasureName matches, so
        ' duplicate names resolve to the earliest one.
        For K As Integer = 0 To QueryMeasures.Count - 1
          If QNewMeasures.Item(0).MeasureName = QueryMeasures.Item(K).MeasureName Then
            M1Idx = K
            Exit For
          End If
        Next

        For K As Integer = 0 To QueryMeasures.Count - 1
          If QNewMeasures.Item(1).MeasureName = QueryMeasures.Item(K).MeasureName Then
            M2Idx = K
            Exit For
          End If
        Next

        QPairMeasureGraphMember.Measure1index = M1Idx
        QPairMeasureGraphMember.Measure2index = M2Idx
        ' If either measure cannot be located, the pair graph is not added.
        If M1Idx = -1 Or M2Idx = -1 Then Exit Sub
        'If a pair graph is found it will be removed
        For Each QGraphMember As QueryGraph2DAllMember In QueryGraph2DAllMembers
          If QGraphMember.IsPairMeasure Then
            QueryGraph2DAllMembers.Remove(QGraphMember)
            Exit For
          End If
        Next

        ' The pair graph is added last, after the per-measure and combined graphs.
        QueryGraph2DAllMembers.Add(QPairMeasureGraphMember, True)
      End If
    Catch ex As Exception
    End Try

  End Sub
#End Region

End Class
End Namespace
