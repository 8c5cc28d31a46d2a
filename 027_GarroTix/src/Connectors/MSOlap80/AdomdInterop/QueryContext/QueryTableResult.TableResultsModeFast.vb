' Finds the query measure behind a grid cell, redraws the grid in a chosen results mode, and sizes
' a plain (non-pivot) grid from the result's row, column and fixed header counts. The two measure
' lookups read the Member or QueryTableParserMember objects stored as user data in the fixed
' header cells and keep the first one on the Measures level that QueryMeasures knows.
' SetTableResultsModeFast usually calls ShowQueryResultsData first and then the mode's own Show
' method, records the mode in ResultModePrevious, times the work and autosizes the grid.
' PrepareFastGrid calls CorrectFixedRowCols before it sizes the grid. CorrectFixedRowCols keeps
' the original fixed counts in one-shot latches, which ChangeDisplayTypeResetCounters re-arms.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Parsing

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

#Region "members"

#End Region

#Region "public methods"

    'DONE MEASURE
    Private Function GetFastQueryMeasure_Pivot(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                    ByVal MyRow As Integer, ByVal MyColumn As Integer) As QueryMeasure

        ' Scans the fixed header rows of the given column from the top, then the fixed columns of
        ' the given row from the left. It stops at the first cell whose user data is exactly of
        ' type Member, sits on the Measures level and has a unique name found in QueryMeasures.
        Dim vMember As Member
        Dim vFullQueryMeasure As QueryMeasure = Nothing
        Dim ThisRow As Integer
        Dim ThisColumn As Integer
        With MyGridControl
            ' With no measures collection, or an empty one, there is nothing to match, so Nothing
            ' is returned before the grid is read.
            If Me.QueryMeasures Is Nothing Then Return vFullQueryMeasure
            If Me.QueryMeasures.Count <= 0 Then Return vFullQueryMeasure

            ' The row scan takes its bound from the grid's own Rows.Fixed, while the column scan
            ' below uses mvarFixedColumnCount.
            If .Rows.Fixed > 0 Then
                For ThisRow = 0 To .Rows.Fixed - 1
                    ' GetType Is GetType(Member) needs the exact type, so user data of a type
                    ' derived from Member is skipped.
                    If Not .GetUserData(ThisRow, MyColumn) Is Nothing AndAlso .GetUserData(ThisRow, MyColumn).GetType Is GetType(Member) Then
                        vMember = CType(.GetUserData(ThisRow, MyColumn), Member)
                        ' Both sides are upper-cased, so a level name of
                        ' "[measures].[measureslevel]" also matches.
                        If vMember.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                            vFullQueryMeasure = Me.QueryMeasures.Item(vMember.UniqueName)
                            ' If the lookup by unique name gives Nothing, the scan moves on to the
                            ' next header cell rather than stopping.
                            If Not vFullQueryMeasure Is Nothing Then
                                Return vFullQueryMeasure
                            End If
                        End If
                    End If
                Next
            End If

            If mvarFixedColumnCount > 0 Then
                For ThisColumn = 0 To mvarFixedColumnCount - 1
                    If Not .GetUserData(MyRow, ThisColumn) Is Nothing AndAlso .GetUserData(MyRow, ThisColumn).GetType Is GetType(Member) Then
                        vMember = CType(.GetUserData(MyRow, ThisColumn), Member)
                        If vMember.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                            vFullQueryMeasure = Me.QueryMeasures.Item(vMember.UniqueName)
                            If Not vFullQueryMeasure Is Nothing Then
                                Return vFullQueryMeasure
                            End If
                        End If
                    End If
                Next
            End If
        End With

        'We did not find it --- if there is only one measure we take it
        If vFullQueryMeasure Is Nothing Then
            ' Fallback when no header cell names a measure: with exactly one measure in the query,
            ' that measure is meant for every cell, so it is returned. With two or more, the
            ' result stays Nothing.
            If Me.QueryMeasures.Count = 1 Then
                Return Me.QueryMeasures.Item(0)
            End If
        End If
        Return vFullQueryMeasure
    End Function
    'DONE MEASURE
    Public Function GetFullQueryMeasure(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
        ByVal MyColumn As Integer, ByVal MyRow As Integer) As QueryMeasure

        ' Unlike the pivot variant, this takes column before row, and it matches
        ' QueryTableParserMember user data instead of Member.
        Dim vMember As QueryTableParserMember
        Dim vFullQueryMeasure As QueryMeasure = Nothing
        Dim ThisRow As Integer
        Dim ThisColumn As Integer
        With MyGridControl
            If Me.QueryMeasures Is Nothing Then Return vFullQueryMeasure
            If Me.QueryMeasures.Count <= 0 Then Return vFullQueryMeasure
            ' A single measure is returned before any header is read, so the grid scan only runs
            ' when there are two or more measures to tell apart.
            If Me.QueryMeasures.Count = 1 Then Return Me.QueryMeasures.Item(0)
            '-----------------------------------------------

            If mvarFixedRowCount > 0 Then
                ' Walks upward from the header row nearest the data. With three fixed rows it
                ' checks rows 2, 1, 0, so the innermost measure header wins.
                For ThisRow = mvarFixedRowCount - 1 To 0 Step -1
                    If Not .GetUserData(ThisRow, MyColumn) Is Nothing AndAlso .GetUserData(ThisRow, MyColumn).GetType Is GetType(QueryTableParserMember) Then
                        vMember = CType(.GetUserData(ThisRow, MyColumn), QueryTableParserMember)
                        If vMember.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                            vFullQueryMeasure = Me.QueryMeasures.Item(vMember.UniqueName)
                            If Not vFullQueryMeasure Is Nothing Then
                                Return vFullQueryMeasure
                            End If
                        End If
                    End If
                Next
            End If

            If mvarFixedColumnCount > 0 Then
                ' Likewise walks the fixed columns right to left, so the column next to the data
                ' is checked first.
                For ThisColumn = mvarFixedColumnCount - 1 To 0 Step -1
                    If Not .GetUserData(MyRow, ThisColumn) Is Nothing AndAlso .GetUserData(MyRow, ThisColumn).GetType Is GetType(QueryTableParserMember) Then
                        vMember = CType(.GetUserData(MyRow, ThisColumn), QueryTableParserMember)
                        If vMember.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                            vFullQueryMeasure = Me.QueryMeasures.Item(vMember.UniqueName)
                            If Not vFullQueryMeasure Is Nothing Then
                                Return vFullQueryMeasure
                            End If
                        End If
                    End If
                Next
            End If
        End With
        ' Nothing here means there are at least two measures and no fixed cell of this row or
        ' column named one of them.
        Return vFullQueryMeasure
    End Function

#End Region



    ''' <summary>
    ''' Holds the mode last drawn; each handled case of both SetTableResultsModeFast methods writes
    ''' it after drawing.
    ''' </summary>
    Public Property ResultModePrevious() As GridResultsModeEnum Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult.ResultModePrevious
        Get
            Return mvarResultModePrevious
        End Get
        Set(ByVal Value As GridResultsModeEnum)
            mvarResultModePrevious = Value
        End Set
    End Property

    Public Property LockFilter() As Boolean Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult.LockFilter
        Get
            Return mvarLockFilter
        End Get
        Set(ByVal Value As Boolean)
            mvarLockFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, the computed modes in SetTableResultsModeFast skip the leading
    ''' ShowQueryResultsData call and work on whatever the grid already holds.
    ''' </summary>
    Public Property SkipNormalView() As Boolean Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult.SkipNormalView
        Get
            Return bSkipNormalView
        End Get
        Set(ByVal Value As Boolean)
            bSkipNormalView = Value
        End Set
    End Property

    ''' <summary>
    ''' Redraws the grid for one results mode, records it as the previous mode, stores the elapsed
    ''' display time and autosizes rows and columns.
    ''' </summary>
    Friend Sub SetTableResultsModeFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
        Optional ByVal MyResultsMode As GridResultsModeEnum = GridResultsModeEnum.normal)

        ' Sum counters start at zero on every call, before any Show method runs.
        mvarSumRowCount = 0
        mvarSumColumnCount = 0
        mvarResultsMode = MyResultsMode

        ' Stores the start time in ticks; the end of the method turns it into elapsed time.
        mvarQueryDisplayTime = DateAndTime.Now.Ticks

        Dim vHasBeenReset As Boolean = False 'flag to say if we did the reset

        If ResultModePrevious = GridResultsModeEnum.normal Then
            vHasBeenReset = True
        End If

        Dim vReset As Boolean = False 'Flag for reset
        If (ResultModePrevious = GridResultsModeEnum.normal Or _
            ResultModePrevious = GridResultsModeEnum.average Or _
            ResultModePrevious = GridResultsModeEnum.sumboth Or _
            ResultModePrevious = GridResultsModeEnum.sumbottom Or _
            ResultModePrevious = GridResultsModeEnum.sumright Or _
            ResultModePrevious = GridResultsModeEnum.normal) Then
            vHasBeenReset = True
        End If

        ' When the last view showed subtotals and the subtotal flag is now off,
        ' ShowQueryResultsData is called once and the previous-view flag is cleared, before the
        ' new mode is drawn.
        If IsNormalPlusSubTotalView_PreviousView = True AndAlso IsNormalPlusSubTotalView = False Then
            ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
            IsNormalPlusSubTotalView_PreviousView = False

        End If
        ' The Case values are the numeric enum values, with the mode names in the trailing
        ' comments. Any other value draws nothing and leaves ResultModePrevious as it was, but
        ' timing and autosizing still run.
        Select Case mvarResultsMode
            Case 1 'normal
                ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ResultModePrevious = GridResultsModeEnum.normal

            Case 14 'normalplussubtotaltable
                ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ' Both branches make the same subtotal call; only the Else branch also sets
                ' IsNormalPlusSubTotalView to True.
                If IsNormalPlusSubTotalView = True Then
                    ShowQueryResultsSubTotals_test(MyGridControl, MyGridControl, 0, 0)
                Else
                    ShowQueryResultsSubTotals_test(MyGridControl, MyGridControl, 0, 0)
                    IsNormalPlusSubTotalView = True
                End If

                ResultModePrevious = GridResultsModeEnum.normalplussubtotals
            Case 7    'average
                ' Each computed mode follows the same order: optionally ShowQueryResultsData, then
                ' the mode's Fast method, then ResultModePrevious is recorded.
                If SkipNormalView = False Then ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ShowAverageDataFast(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.average

            Case 6    'difference
                If SkipNormalView = False Then ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ShowDifferenceDataFast(MyGridControl)
                ResultModePrevious = GridResultsModeEnum.difference

            Case 5    'maxmin
                If SkipNormalView = False Then ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ShowMaxMinDataFast(MyGridControl)
                ResultModePrevious = GridResultsModeEnum.maxmin

            Case 4    'percent in series
                If SkipNormalView = False Then ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ShowPercentInSeriesDataFast(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.percent_in_series

            Case 11    'percent in set
                If SkipNormalView = False Then ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ShowPercentInSetDataFast(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.percent_in_set

            Case 8    'rank
                If SkipNormalView = False Then ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ShowRankDataFast(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.rank

            Case 9    '   'sumright
                If SkipNormalView = False Then ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ShowSummaryRightDataFast(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.sumright

            Case 10    '   'sumbottom
                If SkipNormalView = False Then ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ShowSummaryBottomDataFast(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.sumbottom

            Case 2    'sumboth
                If SkipNormalView = False Then ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ShowSummaryBothDataFast(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.sumboth

            Case 13    '   'dissipation
                If SkipNormalView = False Then ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ShowDissipationInSetDataFast(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.dissipation

        End Select

        ' A tick is 100 nanoseconds, so dividing by 10^7 gives seconds. For example, 25,000,000
        ' elapsed ticks give 2.5.
        mvarQueryDisplayTime = (DateAndTime.Now.Ticks - mvarQueryDisplayTime) / (10 ^ 7)

        ' The first pass sizes with AutoSizeRowAndCol_HierarchyStyles and clears the flag. Every
        ' later call uses AutoSizeRandC.
        If bIsFirstPass = False Then
            AutoSizeRandC(MyGridControl)
        Else
            bIsFirstPass = False
            AutoSizeRowAndCol_HierarchyStyles(MyGridControl)
        End If

    End Sub

    Private Property IsFirstPass() As Boolean
        Get
            Return bIsFirstPass
        End Get
        Set(ByVal Value As Boolean)
            bIsFirstPass = Value
        End Set
    End Property


    ''' <summary>
    ''' Variant used after filtering. It does no timing and no autosizing, and only maxmin calls
    ''' ShowQueryResultsData first. Most modes call the non-Fast Show methods here, but sumright and
    ''' dissipation call the Fast ones.
    ''' </summary>
    Friend Sub SetTableResultsModeFast_AfterFilter( _
        ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
        Optional ByVal MyResultsMode As GridResultsModeEnum = GridResultsModeEnum.normal)

        mvarSumRowCount = 0
        mvarSumColumnCount = 0
        mvarResultsMode = MyResultsMode

        Select Case mvarResultsMode


            ' Modes 1 and 14 draw nothing here and leave ResultModePrevious unchanged.
            Case 1 'normal
                'this is no obe - dont know what you want

            Case 14 'normalplussubtotaltable

            Case 7    'average
                ShowAverageData(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.average


            Case 6    'difference
                ShowDifferenceData(MyGridControl)
                ResultModePrevious = GridResultsModeEnum.difference


            Case 5    'maxmin
                ShowQueryResultsData(MyGridControl, True, Nothing, Nothing, False)
                ShowMaxMinData(MyGridControl)
                ResultModePrevious = GridResultsModeEnum.maxmin


            Case 4    'percent in series
                ShowPercentInSeriesData(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.percent_in_series

            Case 11    'percent in set
                ShowPercentInSetData(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.percent_in_set

            Case 8    'rank
                ShowRankData(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.rank

            Case 9    '   'sumright
                ShowSummaryRightDataFast(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.sumright

            Case 10    '   'sumbottom
                ShowSummaryBottomData(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.sumbottom


            Case 2 ''sumboth
                ShowSummaryBothData(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.sumboth


            Case 13    '   'dissipation
                ShowDissipationInSetDataFast(MyGridControl, Nothing)
                ResultModePrevious = GridResultsModeEnum.dissipation

        End Select

    End Sub

#Region "New Properties For C1"

    ''' <summary>
    ''' One-shot latch: the setter stores a value only while FRFbool is True, then clears it. Later
    ''' writes are ignored until ChangeDisplayTypeResetCounters re-arms it.
    ''' </summary>
    Private Property FixedRowsFast_original() As Integer
        Get
            Return mvarFixedRowsFast_original
        End Get
        Set(ByVal Value As Integer)
            If FRFbool Then
                FRFbool = False
                mvarFixedRowsFast_original = Value
            End If
        End Set
    End Property

    Private Property FixedColsFast_original() As Integer
        Get
            Return mvarFixedColsFast_original
        End Get
        Set(ByVal Value As Integer)
            If FCFbool = True Then
                FCFbool = False
                mvarFixedColsFast_original = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Re-arms both latches, so the next CorrectFixedRowCols call captures the current fixed counts
    ''' as the new originals.
    ''' </summary>
    Public Sub ChangeDisplayTypeResetCounters()
        FRFbool = True
        FCFbool = True
    End Sub

#End Region

    ''' <summary>
    ''' Restores the fixed counts to the latched originals before adding extra columns and rows, so
    ''' repeated calls do not pile up. For example, an original fixed column count of 2 with user
    ''' groups and row numbers gives 4, and a second call gives 4 again rather than 6.
    ''' </summary>
    Private Sub CorrectFixedRowCols()
        FixedColsFast_original = Me.mvarFixedColumnCount
        FixedRowsFast_original = Me.mvarFixedRowCount
        mvarFixedColumnCount = FixedColsFast_original
        mvarFixedRowCount = FixedRowsFast_original

        ' With both axes populated, or only the column axis, the same additions apply. With
        ' neither, the counts stay at the originals.
        If Not Me.RowAxis Is Nothing AndAlso _
            Me.RowAxis.Positions.Count > 0 AndAlso _
            Not Me.ColumnAxis Is Nothing AndAlso _
            Me.ColumnAxis.Positions.Count > 0 Then

            If DoIHaveUserGroups = True Then mvarFixedColumnCount += 1

            If DoIHaveRowNumbers = True Then mvarFixedColumnCount += 1

            ' Column numbers take both an extra fixed column and an extra fixed row.
            If DoIHaveColNumbers = True Then
                mvarFixedColumnCount += 1
                mvarFixedRowCount += 1
            End If


        ElseIf Not Me.ColumnAxis Is Nothing AndAlso _
        Me.ColumnAxis.Positions.Count > 0 Then

            If DoIHaveUserGroups = True Then mvarFixedColumnCount += 1

            If DoIHaveRowNumbers = True Then mvarFixedColumnCount += 1

            If DoIHaveColNumbers = True Then
                mvarFixedColumnCount += 1
                mvarFixedRowCount += 1
            End If
        End If
    End Sub

    Private Property GridPreparedPassed() As Boolean
        Get
            Return mvarGridPreparedPassed
        End Get
        Set(ByVal value As Boolean)
            mvarGridPreparedPassed = value
        End Set
    End Property

    ''' <summary>
    ''' Pivot and mixed tables are handled entirely by PrepareFastGrid_Pivot. Any exception is
    ''' caught and ignored, leaving the grid as far as it got.
    ''' </summary>
    Protected Overridable Sub PrepareFastGrid(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        Try


            If IsPivotTable = True Or IsMixedTable = True Then
                PrepareFastGrid_Pivot(MyGridControl)
                Exit Sub
            End If

            GridHelperClass.ClearGrid(MyGridControl)
            Dim cs As C1.Win.C1FlexGrid.CellStyle

            If Not MyGridControl.Styles Is Nothing AndAlso _
                MyGridControl.Styles.Count > 0 Then
                For Each cs In MyGridControl.Styles

                    ' Only the first style named DataStyle has its Format emptied.
                    If cs.Name = "DataStyle" Then
                        MyGridControl.Styles(cs.Name).Format = ""
                        Exit For

                    End If
                Next
            End If
            GridPreparedPassed = True

            Try
            Catch ex As Exception
            End Try

            With MyGridControl

                ' Must run before the counts are set, because the sizes below add the corrected
                ' fixed counts to the data counts.
                Me.CorrectFixedRowCols()

                .Cols.Count = mvarColumnCount + mvarFixedColumnCount

                .Rows.Count = mvarRowCount + mvarFixedRowCount

                'This is a special case - if the select only has column or row values and no measures
                If mvarFixedRowCount >= .Rows.Count Then
                    .Rows.Count = mvarFixedRowCount + 1
                    .Rows(Me.mvarFixedRowCount).Height = 0
                End If

                .Rows.Fixed = mvarFixedRowCount
                ' The same for columns: a zero-width column is added when there are no data
                ' columns.
                If mvarFixedColumnCount >= .Cols.Count Then
                    .Cols.Count = mvarFixedColumnCount + 1
                    .Cols(Me.mvarFixedColumnCount).Width = 0
                End If
                ' In this mode no columns are fixed, though the count still includes the header
                ' columns.
                If Me.IsItExcelTest = True Then
                    .Cols.Fixed = 0
                Else
                    .Cols.Fixed = mvarFixedColumnCount
                End If

                ' For any CPVersion1 other than "2.0", freezing is allowed, the header columns are
                ' frozen and no rows are frozen.
                If Me.CPVersion1 <> "2.0" Then
                    .AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Both
                    .Cols.Frozen = Me.mvarFixedColumnCount
                    .Rows.Frozen = 0
                End If
            End With
        Catch ex As Exception

        End Try

    End Sub

End Class


End Namespace
