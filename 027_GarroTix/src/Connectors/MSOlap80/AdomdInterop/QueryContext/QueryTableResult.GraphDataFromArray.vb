' Turns the query's two-dimensional cell grid into chart series: one series object per measure in
' QueryMeasures (or just the first one when MeasureNotSpecified is set), filled from the cells
' whose measure caption matches, then an optional combined series and a series pairing two numeric
' measures. PrepareGraphData reads mvarDataArray together with the fixed row and column counts,
' and MeasuresAxisPosition decides whether measures run along columns (0) or rows (1). Each series
' is sized with PrepareDataArray, filled through the array taken from Data, labelled with
' PrepareGraphLabels and handed back with UpdateDataArray. The combined series must be built
' before the pair, because the pair copies its labels, groups, data and settings from the entry
' flagged IsAllMeasure. All results land in QueryGraph2DAllMembers, which each call clears first.
Imports System.Math

Imports Microsoft.AnalysisServices.AdomdClient

Imports SP.P3.CP3.Expressions

Imports GarroTix.Connectors.CommonDefinitions
Imports GarroTix.Connectors.MSOlap80.AdomdDimSource

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult


#Region "Declarations"
        ''' <summary>
        ''' Declared with Shadows, so this event hides the base class event of the same name;
        ''' handlers attached through a QueryResult-typed reference go to the base event, not this
        ''' one.
        ''' </summary>
        Public Shadows Event PropertyChangeEvent As QueryResult.PropertyChangeHandler
#End Region

#Region "Public properties"

        Public Property IsPivotMode() As Boolean Implements ITableResult.IsPivotMode
            Get
                Return mvarIsPivotMode
            End Get
            Set(ByVal Value As Boolean)
                ' The setter only stores the flag and raises no PropertyChangeEvent.
                mvarIsPivotMode = Value
            End Set
        End Property

#End Region

        Public Overrides Sub PrepareGraphData()
            Dim i As Integer, j As Integer
            ' Holds the array taken from a series' Data; cells are written into it and it is
            ' passed back through UpdateDataArray once that series is complete.
            Dim aTemp As Array
            Dim iGraphSeriesActiveRow As Integer
            Dim iGraphSeriesPointsCount As Integer, iGraphSeriesPointsIndex As Integer
            Dim bIsGraphFirstCellWithSpecificMeasureCaptionFounded As Boolean
            Dim jAxisFixedColumnCount As Integer, j2DIndex As Integer
            Dim oGraph2DAllMember As QueryGraph2DAllMember
            Dim oQueryMeasuresAverage As QueryMeasures
            Dim oQueryMeasure As QueryMeasure, sTempMeasureCaption As String
            Dim iCurrentMeasureIndex As Integer
            Dim mtTemp As QueryTableCell
            Dim oGraph2DTemp As QueryGraph2DAllMember

            ' Clearing first means each call rebuilds the series from the current data array
            ' instead of adding to earlier results.
            If Not QueryGraph2DAllMembers Is Nothing Then QueryGraph2DAllMembers.Clear()

            ' A chart needs both a row axis and a column axis, so a result with fewer than two
            ' axes produces no series.
            If CellSet.Axes.Count < 2 Then Exit Sub
            If mvarDataArray Is Nothing Then Exit Sub

            'Preparing 2D classes
            If MeasureNotSpecified Then
                ' Without a specified measure only one series is built, named after the first
                ' measure's caption.
                sTempMeasureCaption = Me.QueryMeasures(0).MeasureCaption
                Dim oG2DAll As New QueryGraph2DAllMember(sTempMeasureCaption)
                iCurrentMeasureIndex = QueryGraph2DAllMembers.Add(oG2DAll, True)
            Else
                If Not Me.QueryMeasures Is Nothing AndAlso Me.QueryMeasures.Count > 0 Then
                    For Each oQueryMeasure In Me.QueryMeasures
                        sTempMeasureCaption = oQueryMeasure.MeasureCaption
                        Dim oG2DAll As New QueryGraph2DAllMember(sTempMeasureCaption)
                        iCurrentMeasureIndex = QueryGraph2DAllMembers.Add(oG2DAll, True)
                    Next
                End If
            End If

            ' Nothing to fill if no series were created, for instance when QueryMeasures is empty.
            If QueryGraph2DAllMembers Is Nothing Then Exit Sub
            If QueryGraph2DAllMembers.Count <= 0 Then Exit Sub


            Dim iFixedRowCount As Integer, iFixedColumnCount As Integer

            ' The fixed counts choose a sample line: row iFixedRowCount when measures are on
            ' columns, column iFixedColumnCount when measures are on rows.
            iFixedRowCount = mvarFixedRowCount
            iFixedColumnCount = mvarFixedColumnCount

            Select Case MeasuresAxisPosition
                Case 0
                    'put measures on columns
                    For Each oGraph2DTemp In QueryGraph2DAllMembers
                        iGraphSeriesActiveRow = 0
                        iGraphSeriesPointsIndex = 0

                        ' Counts the columns of the sample row whose measure caption equals this
                        ' series' GraphName; that count becomes the number of points per series
                        ' row, and every row is assumed to follow the same column pattern.
                        For j = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                            mtTemp = CType(mvarDataArray.GetValue(iFixedRowCount, j), QueryTableCell)
                            If mtTemp.CellMeasureCaption = oGraph2DTemp.GraphName Then
                                iGraphSeriesPointsIndex += 1
                            End If
                        Next

                        ' Every row of the data array becomes a series row, header rows included,
                        ' because the fill loop below visits all rows.
                        iGraphSeriesActiveRow = mvarDataArray.GetUpperBound(0) - mvarDataArray.GetLowerBound(0) + 1
                        oGraph2DTemp.PrepareDataArray(iGraphSeriesActiveRow, iGraphSeriesPointsIndex)
                        aTemp = oGraph2DTemp.Data

                        iGraphSeriesActiveRow = 0
                        iGraphSeriesPointsCount = 0

                        ' The row counter is raised before any write, so indices are 1-based: the
                        ' data array's first row fills series row 1, and point counts also start
                        ' at 1 in each row.
                        For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                            iGraphSeriesActiveRow = iGraphSeriesActiveRow + 1
                            iGraphSeriesPointsCount = 0

                            For j = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                                mtTemp = CType(mvarDataArray.GetValue(i, j), QueryTableCell)

                                If mtTemp.CellMeasureCaption = oGraph2DTemp.GraphName Then
                                    iGraphSeriesPointsCount += 1

                                    ' Zero is written first, so non-numeric cells keep 0 as their
                                    ' value.
                                    aTemp.SetValue(0, iGraphSeriesActiveRow, iGraphSeriesPointsCount)

                                    If mtTemp.IsNumericCell Then
                                        ' Values at or beyond plus or minus 1.0E+308 are stored as
                                        ' 0 rather than converted, e.g. 1.5E+308 becomes 0 while
                                        ' 42.7 is stored as 42.7.
                                        If CDbl(mtTemp.ValueOriginal) <= -1.0E+308 Then
                                            aTemp.SetValue(0, iGraphSeriesActiveRow, iGraphSeriesPointsCount)
                                        ElseIf CDbl(mtTemp.ValueOriginal) >= 1.0E+308 Then
                                            aTemp.SetValue(0, iGraphSeriesActiveRow, iGraphSeriesPointsCount)
                                        Else
                                            aTemp.SetValue(CDbl(mtTemp.ValueOriginal), iGraphSeriesActiveRow, iGraphSeriesPointsCount) 'get rid of overflow errors
                                        End If
                                    End If

                                    ' Labels are collected from each matching cell's members; the
                                    ' axis argument is 0 here and 1 in the rows case.
                                    oGraph2DTemp.PrepareGraphLabels(mtTemp.CellMembers, 0, "")

                                End If

                            Next
                        Next

                        oGraph2DTemp.UpdateDataArray(aTemp)

                    Next


                Case 1
                    'Measures on rows
                    For Each oGraph2DTemp In QueryGraph2DAllMembers
                        iGraphSeriesActiveRow = 0
                        iGraphSeriesPointsIndex = 0

                        ' With measures on rows the series row count is the number of rows whose
                        ' cell in the sample column carries this measure's caption, while the
                        ' point count is the full column count.
                        For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                            mtTemp = CType(mvarDataArray.GetValue(i, iFixedColumnCount), QueryTableCell)
                            If mtTemp.CellMeasureCaption = oGraph2DTemp.GraphName Then
                                iGraphSeriesActiveRow += 1
                            End If
                        Next

                        iGraphSeriesPointsIndex = mvarDataArray.GetUpperBound(1) - mvarDataArray.GetLowerBound(1) + 1
                        oGraph2DTemp.PrepareDataArray(iGraphSeriesActiveRow, iGraphSeriesPointsIndex)
                        aTemp = oGraph2DTemp.Data

                        iGraphSeriesActiveRow = 0
                        iGraphSeriesPointsCount = 0

                        ' A series row is claimed only by the first matching cell in a data row,
                        ' so rows without this measure are skipped; with rows alternating A, B, A,
                        ' B, series A takes rows 0 and 2 as series rows 1 and 2.
                        For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                            iGraphSeriesPointsCount = 0
                            bIsGraphFirstCellWithSpecificMeasureCaptionFounded = False
                            For j = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                                mtTemp = CType(mvarDataArray.GetValue(i, j), QueryTableCell)

                                If mtTemp.CellMeasureCaption = oGraph2DTemp.GraphName Then
                                    If Not bIsGraphFirstCellWithSpecificMeasureCaptionFounded Then
                                        bIsGraphFirstCellWithSpecificMeasureCaptionFounded = True
                                        iGraphSeriesActiveRow = iGraphSeriesActiveRow + 1
                                    End If

                                    iGraphSeriesPointsCount += 1

                                    aTemp.SetValue(0, iGraphSeriesActiveRow, iGraphSeriesPointsCount)

                                    If mtTemp.IsNumericCell Then
                                        If CDbl(mtTemp.ValueOriginal) <= -1.0E+308 Then
                                            aTemp.SetValue(0, iGraphSeriesActiveRow, iGraphSeriesPointsCount)
                                        ElseIf CDbl(mtTemp.ValueOriginal) >= 1.0E+308 Then
                                            aTemp.SetValue(0, iGraphSeriesActiveRow, iGraphSeriesPointsCount)
                                        Else
                                            aTemp.SetValue(CDbl(mtTemp.ValueOriginal), iGraphSeriesActiveRow, iGraphSeriesPointsCount) 'get rid of overflow errors
                                        End If
                                    End If

                                    oGraph2DTemp.PrepareGraphLabels(mtTemp.CellMembers, 1, "")

                                End If

                            Next
                        Next

                        oGraph2DTemp.UpdateDataArray(aTemp)

                    Next
            End Select


            'Average graph - we have all real graphs and we try to get average 2d class
            Try
                ' The combined series is only attempted when more than one series exists.
                If Me.QueryGraph2DAllMembers.Count > 1 Then
                    oGraph2DAllMember = Nothing
                    ' The variable is passed in as Nothing, and the combined series is added only
                    ' if it comes back set.
                    PrepareGraph2DData(oGraph2DAllMember)

                    If Not oGraph2DAllMember Is Nothing Then
                        oGraph2DAllMember.QueryMeasuresInMDX = Me.QueryMeasures
                        ' The IsAllMeasure flag is what the pair step below searches for.
                        oGraph2DAllMember.IsAllMeasure = True
                        Me.QueryGraph2DAllMembers.Add(oGraph2DAllMember, True)
                    End If
                End If
            Catch ex As Exception

            End Try

            ' Any exception in the combined step above is swallowed, so a failure there leaves out
            ' the combined series but still lets this pair step run.
            Try
                If Me.QueryGraph2DAllMembers.Count > 0 Then
                    Dim bTwoAllItemsCountOver As Boolean = False
                    Dim iMeasuresNumericCount As Integer = 0

                    ' Only measures that are numeric and not failed count toward a pair; fewer
                    ' than two means no pair series is built.
                    For Each oQueryMeasureInfo As QueryMeasure In Me.QueryMeasures
                        If oQueryMeasureInfo.IsNumeric AndAlso Not oQueryMeasureInfo.IsFailedMeasure Then
                            iMeasuresNumericCount += 1
                        End If
                    Next

                    If iMeasuresNumericCount < 2 Then Exit Sub ' no need

                    Dim oQueryMeasuresNumericOnly As New QueryMeasures
                    Dim oGraph2DAllMemberPair As QueryGraph2DAllMember = Nothing

                    If Me.QueryMeasures.Count > 1 Then
                        ' The filtered list keeps QueryMeasures order, so the pair is the first
                        ' two numeric, non-failed measures; with Units (text), Sales, Cost, Margin
                        ' the pair is Sales and Cost.
                        For Each qm As QueryMeasure In Me.QueryMeasures
                            If qm.IsFailedMeasure Then Continue For
                            If qm.IsNumeric Then
                                oQueryMeasuresNumericOnly.Add(qm)
                            End If
                        Next
                    Else
                        Exit Sub ' no need
                    End If

                    ' With that example the series is named "P - Sales,Cost".
                    oGraph2DAllMemberPair = New QueryGraph2DAllMember("P - " & oQueryMeasuresNumericOnly(0).MeasureCaption & "," & oQueryMeasuresNumericOnly(1).MeasureCaption)

                    Try
                        ' Only the first entry flagged IsAllMeasure is copied (Exit For below); if
                        ' none exists, the pair keeps just what its constructor gives it plus the
                        ' settings set after this loop.
                        For Each qAllMember As QueryGraph2DAllMember In Me.QueryGraph2DAllMembers
                            If qAllMember.IsAllMeasure Then
                                oGraph2DAllMemberPair.IQueryGraph2DStyle = qAllMember.IQueryGraph2DStyle
                                For iTempPair As Integer = 0 To qAllMember.LegendLabels.Count - 1
                                    oGraph2DAllMemberPair.LegendLabels.Add(qAllMember.LegendLabels(iTempPair))
                                Next
                                For iTempPair As Integer = 0 To qAllMember.DataLabels.Count - 1
                                    oGraph2DAllMemberPair.DataLabels.Add(qAllMember.DataLabels(iTempPair))
                                Next
                                For iTempPair As Integer = 0 To qAllMember.Groups.Count - 1
                                    oGraph2DAllMemberPair.Groups.Add(qAllMember.Groups(iTempPair))
                                Next
                                For iTempPair As Integer = 0 To qAllMember.GroupSetters.Count - 1
                                    oGraph2DAllMemberPair.GroupSetters.Add(qAllMember.GroupSetters(iTempPair))
                                Next
                                oGraph2DAllMemberPair.UpdateDataArray(qAllMember.Data)
                                oGraph2DAllMemberPair.DoWeHaveAverage = qAllMember.DoWeHaveAverage
                                oGraph2DAllMemberPair.DoWeHaveMax = qAllMember.DoWeHaveMax
                                oGraph2DAllMemberPair.DoWeHaveMin = qAllMember.DoWeHaveMin
                                oGraph2DAllMemberPair.DoWeHaveTrends = qAllMember.DoWeHaveTrends
                                oGraph2DAllMemberPair.ForecastPeriod = qAllMember.ForecastPeriod
                                oGraph2DAllMemberPair.ForecastType = qAllMember.ForecastType
                                For iTempPair As Integer = 0 To qAllMember.LegendLabels.Count - 1
                                    oGraph2DAllMemberPair.LegendLabels.Add(qAllMember.LegendLabels(iTempPair))
                                Next
                                ' Whichever branch runs, the pair's QueryMeasuresInMDX ends up
                                ' holding the same measures as Me.QueryMeasures, in the same
                                ' order.
                                If oGraph2DAllMemberPair.QueryMeasuresInMDX Is Nothing Then
                                    oGraph2DAllMemberPair.QueryMeasuresInMDX = New QueryMeasures
                                    For Each qMeasure As QueryMeasure In Me.QueryMeasures
                                        oGraph2DAllMemberPair.QueryMeasuresInMDX.Add(qMeasure)
                                    Next
                                Else
                                    If oGraph2DAllMemberPair.QueryMeasuresInMDX.Count < 1 Then
                                        For Each qMeasure As QueryMeasure In Me.QueryMeasures
                                            oGraph2DAllMemberPair.QueryMeasuresInMDX.Add(qMeasure)
                                        Next
                                    Else
                                        oGraph2DAllMemberPair.QueryMeasuresInMDX.Clear()
                                        For Each qMeasure As QueryMeasure In Me.QueryMeasures
                                            oGraph2DAllMemberPair.QueryMeasuresInMDX.Add(qMeasure)
                                        Next
                                    End If
                                End If
                                Exit For
                            End If
                        Next

                        oGraph2DAllMemberPair.IsAllMeasure = False
                        oGraph2DAllMemberPair.IsPairMeasure = True
                        oGraph2DAllMemberPair.Measure1Format = oQueryMeasuresNumericOnly(0).FormatStringOriginal
                        oGraph2DAllMemberPair.Measure2Format = oQueryMeasuresNumericOnly(1).FormatStringOriginal
                        oGraph2DAllMemberPair.Measure1UniqueName = oQueryMeasuresNumericOnly(0).MeasureName
                        oGraph2DAllMemberPair.Measure2UniqueName = oQueryMeasuresNumericOnly(1).MeasureName

                        ' The two captions are joined with four bars, e.g. "Sales||||Cost".
                        oGraph2DAllMemberPair.PairMeasureNames = oQueryMeasuresNumericOnly(0).MeasureCaption & "||||" & oQueryMeasuresNumericOnly(1).MeasureCaption

                        Dim iMeasureIndex1 As Integer = -1, iMeasureIndex2 As Integer = -1
                        Dim iLoopMeasure As Integer = 0

                        ' Indices are looked up by MeasureName in the full QueryMeasures, so they
                        ' count text and failed measures too: with Units, Sales, Cost the indices
                        ' are 1 and 2.
                        For iLoopMeasure = 0 To Me.QueryMeasures.Count - 1
                            If oQueryMeasuresNumericOnly(0).MeasureName = Me.QueryMeasures(iLoopMeasure).MeasureName Then
                                iMeasureIndex1 = iLoopMeasure
                                Exit For
                            End If
                        Next

                        For iLoopMeasure = 0 To Me.QueryMeasures.Count - 1
                            If oQueryMeasuresNumericOnly(1).MeasureName = Me.QueryMeasures(iLoopMeasure).MeasureName Then
                                iMeasureIndex2 = iLoopMeasure
                                Exit For
                            End If
                        Next

                        oGraph2DAllMemberPair.Measure1index = iMeasureIndex1
                        oGraph2DAllMemberPair.Measure2index = iMeasureIndex2

                        ' If either measure cannot be found by name, the method ends without
                        ' adding the pair.
                        If iMeasureIndex1 = -1 Or iMeasureIndex2 = -1 Then Exit Sub

                        ' At most one earlier pair is removed, and the loop stops right after
                        ' Remove so enumeration does not continue over the changed collection.
                        For Each oGr As QueryGraph2DAllMember In Me.QueryGraph2DAllMembers
                            If oGr.IsPairMeasure Then
                                Me.QueryGraph2DAllMembers.Remove(oGr)
                                Exit For
                            End If
                        Next

                        ' The pair is added last; any exception inside this block drops the pair
                        ' silently through the empty Catch.
                        Me.QueryGraph2DAllMembers.Add(oGraph2DAllMemberPair, True)
                    Catch
                    End Try

                End If
            Catch
            End Try

        End Sub

    End Class

End Namespace
