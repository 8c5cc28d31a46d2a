' Builds the graph series descriptions for a query table result from the measures in the current
' cell set, and holds the table's state fields and its pivot and filter properties.
' PrepareGraphDataFastBig clears QueryGraph2DAllMembers and refills it in a fixed order. First it
' adds one member per numeric measure. Next it adds a combined "all" member when more than one was
' added. Last it adds a single pair member, which copies its labels and data from the combined
' member. Each member also takes this object's graph option settings (trends, forecast,
' min/max/average, reference lines, label angle, line and point size), copied on by the small
' helper routines at the end.
#Region " Imports "

Imports System.Collections.Generic
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid.Util
Imports GarroTix.Controls
Imports GarroTix.Common.Tooltips
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdParser
Imports GarroTix.Connectors.MSOlap80.AdomdServer2000
Imports GarroTix.Connectors.MSOlap80.AdomdSolution
Imports GarroTix.Connectors.MSOlap80.AdomdDimensionSource
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.Chart
Imports System.Drawing
Imports changehistory_info
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

#Region " Events "

#End Region 'Events

#Region " Declarations "

    ''' <summary>
    ''' Backing field for IsGridFiltered; in this code it is read and written only through that
    ''' property.
    ''' </summary>
    Private mvarIsGridFiltered As Boolean
#Region " Graph2DAllType "

    Private mvarQueryGraph2DAllMembers As QueryGraph2DAllMembers

#End Region 'Graph2DAllType


    Private mvarLastMeasureName As String
    Private mvarIsRankCalculated As Boolean
    Private mvarIsKPIdefined As Boolean
    Private mvarTableRowHeaderLength As Integer
    Private mvarTableColumnHeaderLength As Integer

    Private ImamLi_CellProperties As Boolean
    Private ImamLi_FormatShort As Boolean
    Private MeasureFormatShort As String
    Private bIsNonFormatedValue As Boolean
    Private bIsFormatShortNoZeros As Boolean
    Private bIsFormatShort As Boolean
    Private bIsCPNonFormatedValue As Boolean
    Private bNormalPlusSubTotalView As Boolean
    Private bNormalPlusSubTotalView_PreviousView As Boolean

    Private bDoIHaveRowColors As Boolean
    Private RowColorsHierarchy As String
    Private RowColorsMembers As String

    Public bDoIHaveColumnColors As Boolean
    Public ColumnColorsHierarchy As String
    Public ColumnColorsMembers As String


    Private bDoIHaveUserGroups As Boolean
    Private sCPVersion1 As String
    Private bZabraniViewove As Boolean

    Private mvarIfStacked As Boolean ' mvarIfStacked ovo se odnosi na ako graf ima predviden stack dimenziju tada je MultiSeries = false

    Private mvarGraphExecutionFirstPass As Boolean

    Private mvarIsPivotMode As Boolean

    Public bDoWeHaveRestrictions_QTR As Boolean
    Public sPswd_QTR As String

    Public bAddDimension_QTR As Boolean
    Public bRemoveDimension_QTR As Boolean
    Public bRemove_QTR As Boolean
    Public bIsolate_QTR As Boolean
    Public bDrillDown_QTR As Boolean
    Public bDrillUp_QTR As Boolean
    Public bFilter_QTR As Boolean
    Public bPushToFilter_QTR As Boolean
    Public bMoveToAxis_QTR As Boolean
    Public bPushAndReplace_QTR As Boolean
    Public bReplaceDimension_QTR As Boolean
    Public bDrillThrough_QTR As Boolean
    Public bOrganizeMembers_QTR As Boolean
    Public bCreateMeasure_QTR As Boolean
    Public bAddRemoveMembers_QTR As Boolean

    Public bOther As Boolean

    Public bAddFunction_QTR As Boolean
    Public bShowMe_QTR As Boolean
    Public bHowMany_QTR As Boolean

    Public bDoWeHaveBars As Boolean
    Public bColorizeRowsColsFirst As Boolean
    Public bIsSubtotalAtTableTop As Boolean

    Private bIsItExcelTest As Boolean

    Private bDoWeHaveTrends As Boolean
    Private intForecastPeriods As Integer
    Private sForecastType As String
    Private bDoWeHaveMax As Boolean
    Private bDoWeHaveAverage As Boolean
    Private bDoWeHaveMin As Boolean

    Private bDoWeHavePairs As Boolean
    Public bUseDM_PlaceHolders As Boolean
    Private mvarPairsM1UN As String
    Private mvarPairsM2UN As String
    Private mvarPairsM1Format As String
    Private mvarPairsM2Format As String

    Private iNumberOfFrozenColumns As Integer
    Private bDoWeHaveFrozenColumns As Boolean

    Private bIsItDAmode As Boolean
    Private bIsItDashboard As Boolean
    Private sUserGroupsName As String

    Private bDoIHaveRowNumbers As Boolean
    Private sRowNumbersType As String

    Private bDoIhaveNewColumnsOrder As Boolean

    Private mvarUserGroupsCollection As Dictionary(Of String, String)

    Private mvarColumnCollection As Dictionary(Of String, String)
    Private mvarColumnOriginalCollection As Dictionary(Of String, String)
    Private mvarHierarchyChangedCaptions As Dictionary(Of String, String)
    Private mvarColumnWidthCollection As Dictionary(Of Integer, Integer)
    Private mvarRowHeightCollection As Dictionary(Of Integer, Integer)

    Private bUserGroupsHierarchy As String

    Private bDoWeHaveRowHeight As Boolean
    Private mvarRowHeight As Integer

    Public SortOrderColHierarchyCollection As Dictionary(Of String, String)
    Public SortOrderRowHierarchyCollection As Dictionary(Of String, String)

    Private bDoWeHaveRowSortOrder As Boolean
    Private bDoWeHaveColSortOrder As Boolean

    Private mvarCellsFormat As Dictionary(Of String, String)
    Private mvarHidenRowsList As Dictionary(Of String, String)
    Private mvarHidenColsList As Dictionary(Of String, String)

    Private bDoWeHaveHidenColsList As Boolean
    Private bDoWeHaveHidenRowsList As Boolean

    Private sLastTab As String

    Private bDoWeHaveY_StartFor_Graph As Boolean
    Private bY_Start_For_Graph As Double


    Public mvarInsertedRowsList As Dictionary(Of String, String)
    Public mvarInsertedColsList As Dictionary(Of String, String)

    Private mvarColumnHierarchyWidthCollection As Dictionary(Of String, Integer)
    Private mvarRowHierarchyWidthCollection As Dictionary(Of String, Integer)

    Private mvarGraphExcludedSeriesList As Dictionary(Of Integer, String)

    Private mvarInsertedRowsNumber As Integer
    Private mvarInsertedColsNumber As Integer

    Private mvarDoIHaveInsertedCols As Boolean
    Private mvarDoIHaveInsertedRows As Boolean

    Private bdoWeHaveLabelsAngle As Boolean
    Private dLabels_angle As Integer

    Private bDoWeHave_Reference_Line_Graph_Low As Boolean
    Private bDoWeHave_Reference_Line_Graph_Mid As Boolean
    Private bDoWeHave_Reference_Line_Graph_High As Boolean
    Private dReference_Line_Graph_Value_Low As Double
    Private dReference_Line_Graph_Value_High As Double
    Private dReference_Line_Graph_Value_Mid_Low As Double
    Private dReference_Line_Graph_Value_Mid_High As Double

    Private bDoWeHaveMeasureAsLabelFormat As Boolean
    Private sMeasureAsLabelFormat As String

    Private bColapsExpandExtraColumns As Boolean

    Private mvarMeasurePairSeparatePoints As Boolean
    Private bDoNotSortMeasuresMiniGraph As Boolean
    Private bScatterGraph As Boolean
    Private bDoIHaveMergedRowsMode As Boolean
    Private bWatterFalls As Boolean
    Private bDoWeHave3DsplitterPosition As Boolean
    Private iGraph3DSplitterPosition As Integer
    Private bGraph3D As Boolean
    Private bStDev As Boolean
    Private bPareto As Boolean
    Private bdoWeHaveLineThickness As Boolean
    Private dLineThickness As Integer
    Private bdoWeHavePointSize As Boolean
    Private dPointSize As Integer
    Private bReferentnaLinija As Boolean
    Private dReferentnaLinijaVrijednost As Double
    Private bMeasureAsLabel As Boolean
    Private bDoIHaveColNumbers As Boolean
    Private sColNumbersType As String

    Private bDoIHaveSwapedAxes As Boolean

    Private mvarIsPivotTable As Boolean
    Private mvarIsMixedTable As Boolean

    ''' <summary>
    ''' Exposed through PivotHcolumns. The getter hands back this same dictionary instance, so a
    ''' caller that changes the returned maps changes this object's pivot state.
    ''' </summary>
    Private mvarPivotHcolumns As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))

    ''' <summary>
    ''' Row-axis counterpart of mvarPivotHcolumns, exposed through PivotHrows with the same
    ''' shared-reference behaviour.
    ''' </summary>
    Private mvarPivotHrows As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))

    Private PivotTable_UsedColumnsInRowHeaders As Integer
    Private mvarMeasuresHUn As String

    Private mvarResultModePrevious As GridResultsModeEnum

    Private mvarLockFilter As Boolean
    Private bSkipNormalView As Boolean
    Private bIsFirstPass As Boolean

    Private mvarFixedRowsFast_original As Integer
    ''' <summary>
    ''' FRFbool and FCFbool start as True, while every other Boolean field here starts with the
    ''' language default of False.
    ''' </summary>
    Private FRFbool As Boolean = True
    Private mvarFixedColsFast_original As Integer
    Private FCFbool As Boolean = True
    Private mvarGridPreparedPassed As Boolean

    Private PivotColumnsHierarchiesLevelCount As Dictionary(Of String, Integer)
    Private PivotColumnsHierarchiesPosition As Dictionary(Of String, Integer)
    Private PivotRowsRowsHierarchiesLevelCount As Dictionary(Of String, Integer)
    Private PivotRowsHierarchiesPosition As Dictionary(Of String, Integer)
    Private MeasurePositionInRows As Integer

    Private ReplacementStringColumn As String
    Private ReplacementStringRow As String
    Private ReplacementR As String
    Private ReplacementC As String
    Private bReplacementTour As Boolean

    Private mvarDataRowsInserted As Integer
    Private mvarDataColsInserted As Integer

    Public bAutosizeRowForceSkip As Boolean
    Public bAutosizeColForceSkip As Boolean
    Private iAutoSizeColTreshold As Integer
    Private iAutoSizeRowTreshold As Integer

    Public bGraphColorSchemaUserDefined As Boolean
    Public sGraphColorSchemaName As String

    Private mvarGraphColorSchema As Dictionary(Of Integer, Color)

    Private bColumnWrap As String
    Private bRowWrap As String

    Public DoIHaveRanges As Boolean
    Public RangeNumber As Integer
    Public RangeMeasure As String
    Public RangeDescription As String
    Public RangeDirection As Boolean
    Public RangeMinimum As List(Of Double)
    Public RangeMaximum As List(Of Double)
    Public RangeForeColor As List(Of Color)
    Public RangeBackColor As List(Of Color)

    Public bBlanksRowNeedReset As Boolean
    Public bBlanksColumnNeedReset As Boolean
    Public bHeadersNeedReset As Boolean


    Private mvarMergeRows As Boolean
    Private mvarMergeColumns As Boolean

    Private FilterMembersColection As CPStrings

    Private CP0 As String ' string koji pamti Header za column 0
    Private CP1 As String ' string koji pamti Header za column 1

    Private PlaceHolders As Collection

    Private bDoIHaveSubtotalsGrouping As Boolean
    Private iSubtotalsGroupingColumn As Integer
    Private sSubtotalsGroupingColumn As String

    Private bDoIHaveSubtotalsColumnsType As Boolean
    Private iSubtotalsColumnsTypeNumber As Integer
    Public SubTotalsColTypes As Collection
    Private SubTotalsColMembers As Collection

    Private StripesHierarchyStart As Integer
    Private StripesRowStart As Integer
    Private StripesStep As Integer

    Private StripesHierarchyStart_Col As Integer
    Private StripesColStart As Integer
    Private StripesStep_Col As Integer

    Private bDidWeHaveStripesRow As Boolean
    Private bDidWeHaveStripesCol As Boolean

    Private ImaLiCellFormat As Boolean
    Private ForeColorIndex As Integer
    Private BackColorIndex As Integer
    Private FontSizeIndex As Integer
    Private FormatIndex As Integer

    Private bImaLiCellProperties As Boolean
    Private bIsItReplaceNULLwithZeros As Boolean

    Public mvarFilterDefinition As String
    Private mvarFilterBlockChange As Boolean

    Private StalesCollectionA1 As CellStyleCollection
    Private StalesCollectionA2 As CellStyleCollection
    Private StalesCollectionA3 As CellStyleCollection

    Private mvarZoomActual As Single
    Private mvarZoomPrevious As Single

    Private RowHeightConstant As Integer

#End Region 'Declarations

#Region " Properties "

    ''' <summary>
    ''' The pivot levels of the column and row hierarchies, keyed by the hierarchy's upper-case
    ''' unique name; the table view hands them over before the pivot table is laid out.
    ''' </summary>
    Public Property PivotHcolumns() As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
        Get
            ' Returns the stored reference itself rather than a copy.
            Return mvarPivotHcolumns
        End Get
        Set(ByVal value As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))
            ' Replaces the whole map at once; assigning Nothing is accepted as it stands.
            mvarPivotHcolumns = value
        End Set
    End Property

    ''' <summary>
    ''' Row-axis counterpart of PivotHcolumns: the same nested map shape, and the same sharing of
    ''' the stored instance with callers.
    ''' </summary>
    Public Property PivotHrows() As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
        Get
            Return mvarPivotHrows
        End Get
        Set(ByVal value As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))
            mvarPivotHrows = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the filtered flag through ITableResult, so code that holds only the interface can
    ''' read or set it.
    ''' </summary>
    Public Property IsGridFiltered() As Boolean Implements ITableResult.IsGridFiltered
        Get
            Return mvarIsGridFiltered
        End Get
        Set(ByVal value As Boolean)
            mvarIsGridFiltered = value
        End Set
    End Property

#End Region 'Properties

#Region " Methods "

#Region " PrepareGraphDataFastBIG "
    ''' <summary>
    ''' Rebuilds QueryGraph2DAllMembers from the current CellSet and QueryMeasures. The grid is only
    ''' passed on to the preparation helpers. The list comes out holding per-measure members, then
    ''' optionally one "all" member, then optionally one pair member, in that order.
    ''' </summary>
    Friend Sub PrepareGraphDataFastBig(ByRef MyGridControl As C1FlexGrid)
#Region " Clear and Check "

        ' Clearing first makes every call start from an empty list, so repeated calls don't pile
        ' up members. When the collection is Nothing, nothing is cleared.
        If Not Me.QueryGraph2DAllMembers Is Nothing Then Me.QueryGraph2DAllMembers.Clear()

        ' Only cell sets with one or two axes are graphed. With any other axis count the method
        ' returns after the clear, so the list stays empty.
        If CellSet.Axes.Count <> 1 And CellSet.Axes.Count <> 2 Then Exit Sub

#End Region

#Region " Prepare 'ALL measures' - In order to display realY format it is (each measure has its own scale)"

        ' Skipped when there are no measures. The pair section below then finds no members and
        ' does nothing.
        If Not (Me.QueryMeasures Is Nothing OrElse Me.QueryMeasures.Count <= 0) Then
            For Each measure As QueryMeasure In Me.QueryMeasures
                ' Non-numeric measures get no series of their own. Each numeric one gets a
                ' separate member, so it can be drawn against its own scale.
                If measure.IsNumeric Then
                    Dim QueryGraph2DAllMember As QueryGraph2DAllMember = Nothing
                    ' The member variable starts as Nothing and is checked after the call. If the
                    ' helper leaves it unset, that measure is skipped instead of being added
                    ' empty.
                    PrepareGraph2dAllFastBig(MyGridControl, QueryGraph2DAllMember, measure.MeasureName, measure.MeasureCaption)
                    If Not QueryGraph2DAllMember Is Nothing Then
                        ' These two flags mark this as a single-measure series, as opposed to the
                        ' combined and pair kinds built further down.
                        QueryGraph2DAllMember.IsAllMeasure = False
                        QueryGraph2DAllMember.IsPairMeasure = False
                        ' The member is given the whole measure list, not only its own measure,
                        ' along with that measure's original and in-use format strings.
                        QueryGraph2DAllMember.QueryMeasuresInMDX = Me.QueryMeasures
                        QueryGraph2DAllMember.MeasureFormat = measure.FormatStringOriginal
                        QueryGraph2DAllMember.MeasureFormatToUse = measure.FormatStringToUse
                        ' CopyIsItProperties and FillQueryGraphMember_ReferenceLine write
                        ' different properties, so their order does not matter. The function
                        ' returns the same instance it was given, so the reassignment keeps the
                        ' same object.
                        CopyIsItProperties(QueryGraph2DAllMember)
                        QueryGraph2DAllMember = FillQueryGraphMember_ReferenceLine(QueryGraph2DAllMember)

                        Me.QueryGraph2DAllMembers.Add(QueryGraph2DAllMember, False)
                    End If
                End If
            Next

            ' Any exception while building the combined series is swallowed. The per-measure
            ' members already added stay in the list, and the pair section still runs.
            Try
                ' The combined series is built only when at least two members exist. For example,
                ' three numeric measures give three members plus a fourth "all" member, while one
                ' numeric measure gives a single member and no combined one.
                If Me.QueryGraph2DAllMembers.Count > 1 Then
                    Dim MyMDXGraph2DAllMember As QueryGraph2DAllMember = Nothing
                    ' The combined member comes from PrepareGraph2dAllFast, not from the
                    ' per-measure Big variant, and is not tied to any single measure name.
                    PrepareGraph2dAllFast(MyGridControl, MyMDXGraph2DAllMember)

                    If Not MyMDXGraph2DAllMember Is Nothing Then
                        MyMDXGraph2DAllMember.QueryMeasuresInMDX = Me.QueryMeasures ' na ovaj nacin za "ALL" scaling je OBAVEZAN
                        ' IsAllMeasure = True is the flag the pair section searches for when it
                        ' picks the member whose labels and data it copies.
                        MyMDXGraph2DAllMember.IsAllMeasure = True
                        MyMDXGraph2DAllMember.IsPairMeasure = False
                        CopyIsItProperties(MyMDXGraph2DAllMember)
                        MyMDXGraph2DAllMember = FillQueryGraphMember_ReferenceLine(MyMDXGraph2DAllMember)
                        Me.QueryGraph2DAllMembers.Add(MyMDXGraph2DAllMember, False)
                    End If

                End If
            Catch ex As Exception
            End Try
        End If
#End Region

#Region " Prepare 'PAIR measures' "
        ' The pair section builds one scatter-style series from the first two usable numeric
        ' measures. It runs only after the per-measure and combined members exist, because it
        ' reads from the combined one.
        Try
            ' With no members at all there is nothing to copy from, so no pair member is made.
            If Me.QueryGraph2DAllMembers.Count > 0 Then
                Dim DoWehavePair As Boolean = False
                Dim counter As Integer = 0

                For Each measure As QueryMeasure In Me.QueryMeasures
                    If measure.IsNumeric AndAlso Not measure.IsFailedMeasure Then counter += 1 ' Prebrojava koliko numerickih measura ima.
                Next
                ' Failed measures are left out of the count. For example, two numeric measures
                ' where one failed give counter = 1, and no pair series is built.
                If counter < 2 Then Exit Sub ' Ako ima manje od dva, izlazi.

                Dim PairMeasures As New QueryMeasures ' Pair graf forsira prvi i drugi mjeru.
                Dim QueryGraph2DPairMember As QueryGraph2DAllMember = Nothing
                ' PairMeasures receives every numeric, non-failed measure in query order. Since
                ' the count above reached at least two, it holds at least two, and only the first
                ' two are used.
                If Me.QueryMeasures.Count > 1 Then ' Provjerava da li radi o pair grafu.
                    For Each measure As QueryMeasure In Me.QueryMeasures
                        If Not measure.IsFailedMeasure AndAlso measure.IsNumeric Then PairMeasures.Add(measure)
                    Next
                Else
                    Exit Sub
                End If
                ' With measures captioned Sales and Cost the series caption becomes "P -
                ' Sales,Cost". Indexing PairMeasures(0) and (1) relies on the count check above.
                QueryGraph2DPairMember = New QueryGraph2DAllMember("P - " + PairMeasures(0).MeasureCaption + "," + PairMeasures(1).MeasureCaption)

                Try
                    ' Data is copied only from the first member flagged IsAllMeasure, and the Exit
                    ' For stops after it. If no combined member exists (for example, two usable
                    ' measures but only one produced a member), the pair member keeps its initial
                    ' labels and data and only receives the settings after this loop.
                    For Each MyMDXGraph2DAllMember As QueryGraph2DAllMember In Me.QueryGraph2DAllMembers ' Uzima sve vrijednosti iz graph2dallvalues, snima ih u PairMembers.
                        If MyMDXGraph2DAllMember.IsAllMeasure Then
                            ' Style, legend labels, data labels, groups and group setters are
                            ' copied from the combined member. The pair series then lays out its
                            ' categories the same way.
                            QueryGraph2DPairMember.IQueryGraph2DStyle = MyMDXGraph2DAllMember.IQueryGraph2DStyle
                            For lIndex As Integer = 0 To MyMDXGraph2DAllMember.LegendLabels.Count - 1
                                QueryGraph2DPairMember.LegendLabels.Add(MyMDXGraph2DAllMember.LegendLabels(lIndex))
                            Next
                            For lIndex As Integer = 0 To MyMDXGraph2DAllMember.DataLabels.Count - 1
                                QueryGraph2DPairMember.DataLabels.Add(MyMDXGraph2DAllMember.DataLabels(lIndex))
                            Next
                            For lIndex As Integer = 0 To MyMDXGraph2DAllMember.Groups.Count - 1
                                QueryGraph2DPairMember.Groups.Add(MyMDXGraph2DAllMember.Groups(lIndex))
                            Next
                            For lIndex As Integer = 0 To MyMDXGraph2DAllMember.GroupSetters.Count - 1
                                QueryGraph2DPairMember.GroupSetters.Add(MyMDXGraph2DAllMember.GroupSetters(lIndex))
                            Next
                            ' The pair series receives the combined member's full data array.
                            ' Which two measures it plots is fixed later through Measure1index and
                            ' Measure2index.
                            QueryGraph2DPairMember.UpdateDataArray(MyMDXGraph2DAllMember.Data)
                            QueryGraph2DPairMember.DoWeHaveAverage = MyMDXGraph2DAllMember.DoWeHaveAverage
                            QueryGraph2DPairMember.DoWeHaveMax = MyMDXGraph2DAllMember.DoWeHaveMax
                            QueryGraph2DPairMember.DoWeHaveMin = MyMDXGraph2DAllMember.DoWeHaveMin
                            QueryGraph2DPairMember.DoWeHaveTrends = MyMDXGraph2DAllMember.DoWeHaveTrends
                            QueryGraph2DPairMember.ForecastPeriod = MyMDXGraph2DAllMember.ForecastPeriod
                            QueryGraph2DPairMember.ForecastType = MyMDXGraph2DAllMember.ForecastType
                            ' Reference-line, label-angle, line and point settings come from this
                            ' object's own values, not from the combined member.
                            QueryGraph2DPairMember = FillQueryGraphMember_ReferenceLine(QueryGraph2DPairMember)
                            For lIndex As Integer = 0 To MyMDXGraph2DAllMember.LegendLabels.Count - 1
                                QueryGraph2DPairMember.LegendLabels.Add(MyMDXGraph2DAllMember.LegendLabels(lIndex))
                            Next
                            ' Whichever branch runs, QueryMeasuresInMDX ends up holding every
                            ' query measure in order, non-numeric ones included. That keeps
                            ' positions aligned with the Measure1index and Measure2index values
                            ' computed below.
                            If QueryGraph2DPairMember.QueryMeasuresInMDX Is Nothing Then
                                QueryGraph2DPairMember.QueryMeasuresInMDX = New QueryMeasures
                                For Each measure As QueryMeasure In Me.QueryMeasures
                                    QueryGraph2DPairMember.QueryMeasuresInMDX.Add(measure)
                                Next
                            Else
                                If QueryGraph2DPairMember.QueryMeasuresInMDX.Count < 1 Then ' ovo ne bi smelo biti ali dodano na svaki slucaj radi mogucih regresija - OVO JE BILO FILTERED TOTAL
                                    For Each measure As QueryMeasure In Me.QueryMeasures
                                        QueryGraph2DPairMember.QueryMeasuresInMDX.Add(measure)
                                    Next
                                Else
                                    QueryGraph2DPairMember.QueryMeasuresInMDX.Clear()
                                    For Each measure As QueryMeasure In Me.QueryMeasures
                                        QueryGraph2DPairMember.QueryMeasuresInMDX.Add(measure)
                                    Next
                                End If
                            End If
                            Exit For

                        End If

                    Next

                    ' This is the only member that this method flags IsPairMeasure. The scatter
                    ' and measure-as-label settings are applied only to it.
                    QueryGraph2DPairMember.IsAllMeasure = False
                    QueryGraph2DPairMember.IsPairMeasure = True
                    QueryGraph2DPairMember.IsItScatter = ScatterGraph
                    QueryGraph2DPairMember.IsMeasureAsLabel = MeasureAsLabel
                    ' Formats and unique names come from the first two usable numeric measures,
                    ' matching the caption built above.
                    QueryGraph2DPairMember.Measure1Format = PairMeasures(0).FormatStringOriginal
                    QueryGraph2DPairMember.Measure2Format = PairMeasures(1).FormatStringOriginal
                    QueryGraph2DPairMember.Measure1UniqueName = PairMeasures(0).MeasureName
                    QueryGraph2DPairMember.Measure2UniqueName = PairMeasures(1).MeasureName
                    QueryGraph2DPairMember.PairMeasureNames = PairMeasures(0).MeasureCaption + "||||" + PairMeasures(1).MeasureCaption ' 21072010 - obzir da moze biti vise od jednog pair measuresa za prikaz trebam razlikovati koji legend label se odnosi na koji pair // 05082010 - dodani separatori

                    ' The indexes are positions in the full QueryMeasures list, not in
                    ' PairMeasures. With measures [Sales numeric, Name text, Cost numeric], the
                    ' pair is Sales/Cost and the indexes are 0 and 2.
                    Dim compare As Integer = -1
                    Dim compare2 As Integer = -1
                    Dim pass As Integer = 0
                    For lIndex As Integer = 0 To Me.QueryMeasures.Count - 1
                        ' A match means the first measure with an equal MeasureName; a later
                        ' duplicate name is never chosen.
                        If PairMeasures(0).MeasureName = Me.QueryMeasures(lIndex).MeasureName Then
                            compare = lIndex
                            Exit For
                        End If
                    Next
                    For lIndex As Integer = 0 To Me.QueryMeasures.Count - 1
                        If PairMeasures(1).MeasureName = Me.QueryMeasures(lIndex).MeasureName Then
                            compare2 = lIndex
                            Exit For
                        End If
                    Next
                    QueryGraph2DPairMember.Measure1index = compare
                    QueryGraph2DPairMember.Measure2index = compare2

                    ' If either name is not found, the method returns without adding the pair
                    ' member, even though the indexes were already written to it.
                    If compare = -1 Or compare2 = -1 Then Exit Sub

                    ' At most one earlier pair member is removed before the new one is added.
                    ' Leaving the loop straight after Remove avoids going on enumerating a
                    ' collection that has just changed.
                    For Each MyMDXGraph2DAllMember As QueryGraph2DAllMember In Me.QueryGraph2DAllMembers
                        If MyMDXGraph2DAllMember.IsPairMeasure Then
                            Me.QueryGraph2DAllMembers.Remove(MyMDXGraph2DAllMember)
                            Exit For
                        End If
                    Next
                    ' The pair member is added last and is the only one passed True as the second
                    ' argument; every other Add in this method passes False.
                    Me.QueryGraph2DAllMembers.Add(QueryGraph2DPairMember, True)
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try
#End Region

    End Sub

#End Region

#Region " FillQueryGraphMember_ReferenceLine "
    ''' <summary>
    ''' Copies this object's reference-line flags and values (low, high, and the mid band with its
    ''' low and high bounds), label angle, line thickness and point size onto the member. It returns
    ''' the same instance it was passed, so callers can assign the result back without changing
    ''' which object they hold.
    ''' </summary>
    Private Function FillQueryGraphMember_ReferenceLine(ByRef myAllMember As QueryGraph2DAllMember) As _
        QueryGraph2DAllMember

        myAllMember.IsReferentnaLinija_Low = Me.DoWeHave_Reference_Line_Graph_Low
        myAllMember.ReferentnaLinijaVrijednost_Low = Me.Reference_Line_Graph_Value_Low

        myAllMember.IsReferentnaLinija_High = Me.DoWeHave_Reference_Line_Graph_High
        myAllMember.ReferentnaLinijaVrijednost_High = Me.Reference_Line_Graph_Value_High

        myAllMember.IsReferentnaLinija_Mid = Me.DoWeHave_Reference_Line_Graph_Mid
        myAllMember.ReferentnaLinijaVrijednost_Mid_High = Me.Reference_Line_Graph_Value_Mid_High
        myAllMember.ReferentnaLinijaVrijednost_Mid_Low = Me.Reference_Line_Graph_Value_Mid_Low

        ' The unqualified names here resolve to members of this instance, just like the
        ' Me-qualified ones above.
        myAllMember.doWeHaveLabelsAngle = doWeHaveLabelsAngle
        myAllMember.Labels_angle = Labels_angle

        myAllMember.doWeHaveLineThickness = doWeHaveLineThickness
        myAllMember.LineThickness = LineThickness
        myAllMember.doWeHavePointSize = doWeHavePointSize
        myAllMember.PointSize = PointSize

        Return myAllMember
    End Function

#End Region

#Region " FillQueryGraphMember "

    ''' <summary>
    ''' Prepares a member as a combined series. It sets the all/pair flags, hands over the full
    ''' measure list, copies the trend, forecast, min/max/average and scatter settings, then the
    ''' same reference-line and drawing settings as FillQueryGraphMember_ReferenceLine. It returns
    ''' the same instance it received.
    ''' </summary>
    Private Function FillQueryGraphMember(ByRef myAllMember As QueryGraph2DAllMember) As QueryGraph2DAllMember
        myAllMember.IsAllMeasure = True
        myAllMember.IsPairMeasure = False
        myAllMember.QueryMeasuresInMDX = Me.QueryMeasures
        myAllMember.DoWeHaveTrends = Me.DoWeHaveTrends
        myAllMember.ForecastPeriod = Me.ForecastPeriods
        myAllMember.ForecastType = Me.ForecastType
        myAllMember.DoWeHaveAverage = Me.DoWeHaveAverage
        myAllMember.DoWeHaveMax = Me.DoWeHaveMax
        myAllMember.DoWeHaveMin = Me.DoWeHaveMin
        ' Unlike CopyIsItProperties, this sets IsItScatter but not the Pareto, StDev or waterfall
        ' flags. A member filled only here keeps whatever values those flags already had.
        myAllMember.IsItScatter = Me.ScatterGraph

        myAllMember.IsReferentnaLinija_Low = Me.DoWeHave_Reference_Line_Graph_Low
        myAllMember.ReferentnaLinijaVrijednost_Low = Me.Reference_Line_Graph_Value_Low

        myAllMember.IsReferentnaLinija_High = Me.DoWeHave_Reference_Line_Graph_High
        myAllMember.ReferentnaLinijaVrijednost_High = Me.Reference_Line_Graph_Value_High

        myAllMember.IsReferentnaLinija_Mid = Me.DoWeHave_Reference_Line_Graph_Mid
        myAllMember.ReferentnaLinijaVrijednost_Mid_High = Me.Reference_Line_Graph_Value_Mid_High
        myAllMember.ReferentnaLinijaVrijednost_Mid_Low = Me.Reference_Line_Graph_Value_Mid_Low

        myAllMember.doWeHaveLabelsAngle = doWeHaveLabelsAngle
        myAllMember.Labels_angle = Labels_angle

        myAllMember.doWeHaveLineThickness = doWeHaveLineThickness
        myAllMember.LineThickness = LineThickness
        myAllMember.doWeHavePointSize = doWeHavePointSize
        myAllMember.PointSize = PointSize

        Return myAllMember
    End Function

    ''' <summary>
    ''' Copies the analysis options (trends with forecast period and type, average, max, min,
    ''' Pareto, standard deviation, waterfall) from this object onto a member. It leaves the
    ''' series-kind flags and the reference-line settings untouched, so callers pair it with
    ''' FillQueryGraphMember_ReferenceLine.
    ''' </summary>
    Private Sub CopyIsItProperties(ByRef myMdxGraph2DAllMember As QueryGraph2DAllMember)
        myMdxGraph2DAllMember.DoWeHaveTrends = Me.DoWeHaveTrends
        myMdxGraph2DAllMember.ForecastPeriod = Me.ForecastPeriods
        myMdxGraph2DAllMember.ForecastType = Me.ForecastType
        myMdxGraph2DAllMember.DoWeHaveAverage = Me.DoWeHaveAverage
        myMdxGraph2DAllMember.DoWeHaveMax = Me.DoWeHaveMax
        myMdxGraph2DAllMember.DoWeHaveMin = Me.DoWeHaveMin
        myMdxGraph2DAllMember.IsPareto = Me.Pareto
        myMdxGraph2DAllMember.IsStDev = Me.StDev
        myMdxGraph2DAllMember.IsWatterFalls = Me.WatterFalls
    End Sub

#End Region

#End Region 'Methods

End Class
End Namespace
