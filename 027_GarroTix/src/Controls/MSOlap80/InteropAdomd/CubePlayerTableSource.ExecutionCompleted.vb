' Handles the end of an asynchronous cube query for the table view by inspecting the returned
' ADOMD cellset and choosing one outcome: an error notification, a dialog for a scalar result, an
' empty-cellset error with a history entry, or attaching the cellset for display.
' OnExecutionCompleted receives the cellset, last error and internal-query flag as arguments,
' while PropertyCallChanged dispatches notifications and, for ExecutionCompleted, reads the same
' data from CPAsynQuery. Both share the fields mvarCellSet, mvarQueryTableResult,
' mvarIntenalQueryTableResult, mvarIntenalQueryMeasures, mvarQueryExecutionTime and
' mvarDisplayMode. Every outcome is reported to listeners through OnPropertyChanged with a
' PropertyEnum value. For an internal query, the grid layout is saved and the current result is
' cleaned up and replaced by the internal result before the new cellset is attached, and measure
' exception settings are carried over.
Imports System.Drawing.Design
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Controls
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapPivotTableInterfaces
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements IQueryGridSyle

#Region " Variables for Dynamic Properties "
    ''###########  internal Variables for Dynamic Properties ###############

#End Region

#Region " Variables for internal Use "


#End Region

#Region "Private Methodes "

    ''' <summary>
    ''' Classifies a finished query by axis count and routes it. No axes means a scalar, one or two
    ''' axes are checked for emptiness, and more than two is rejected. A non-empty result replaces
    ''' the current result on internal queries, stores the cellset and copies measure exception
    ''' settings, then only sets mvarIsDisplayAvailable; it makes no DisplayCellSet call.
    ''' </summary>
    Private Sub OnExecutionCompleted(ByVal MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet, _
                                ByVal MyLastError As VirtualErrorInfoBase, _
                                ByVal MyIsInternalQuery As Boolean)
        Try
            ' The compare-to state is reset before any branch, so even a failed or empty query
            ' clears it.
            Me.OnPropertyChanged(PropertyEnum.ResetAndHideCompareTo, Nothing)
            '----------------------------------------------------------------
            Try
                ' Without a result object there is nothing to attach the cellset to, so the method
                ' stops before raising any further notification.
                If mvarQueryTableResult Is Nothing Then Return

            Catch ex As Exception

            End Try

            Try

                Dim CellSetResult As String = ""

                ' A missing cellset is reported as ErrorQuery, carrying the supplied error when
                ' there is one and Nothing otherwise, and no other branch runs.
                If MyCellSet Is Nothing Then


                    If Not (MyLastError Is Nothing) Then
                        OnPropertyChanged(PropertyEnum.ErrorQuery, MyLastError)

                    Else
                        OnPropertyChanged(PropertyEnum.ErrorQuery, Nothing)
                    End If
                    Return
                End If

                Dim MyAxesCount As Integer
                ' The axis count decides the branch: 0 scalar, 1 or 2 tabular, 3 or more
                ' unsupported.
                MyAxesCount = MyCellSet.Axes.Count
                Dim MyEmptyCellset As Boolean
                ' MyEmptyCellset is set to True up front. If the scalar turns out blank, the code
                ' falls through to the empty-cellset branch below instead of returning.
                If MyAxesCount = 0 Then

                    MyEmptyCellset = True

                    ' Return the scalar value
                    Dim TempResult As String = ""
                    ' A cellset with no axes holds a single cell, read by ordinal 0. Both the cell
                    ' and its FormattedValue are checked so that a missing value leaves TempResult
                    ' blank rather than throwing.
                    If Not (MyCellSet(0) Is Nothing) AndAlso Not (MyCellSet(0).FormattedValue Is Nothing) Then TempResult = MyCellSet(0).FormattedValue

                    ' Only a non-blank formatted value counts as a scalar result. For example,
                    ' "1,234" shows the dialog, while "" goes on to the empty-cellset error.
                    If TempResult <> "" Then

                        ' The dialog gets this control's image lists before SetButtonIcons is
                        ' called, so its buttons can be drawn from them.
                        Dim dlg = New DialogResultEmptyCellset()
                        dlg.ImageList16 = Me.ImageList16
                        dlg.ImageList16Olap = Me.ImageList16Olap
                        dlg.SetButtonIcons()

                        dlg.txtResult.Text = TempResult
                        ' ShowDialog blocks until the user closes the dialog. The dialog is then
                        ' closed and disposed here, because a modal form is not disposed
                        ' automatically when it closes.
                        dlg.ShowDialog(Me)
                        dlg.Close()
                        dlg.Dispose()
                        dlg = Nothing
                        Me.Refresh()
                        ' The grid is cleared because a scalar has no rows or columns, and leaving
                        ' the previous query's rows would misrepresent the result.
                        GridHelperClass.ClearGrid(GridQueryResults)


                        ' ExecuteQueryScalar tells listeners the query ended as a scalar. The
                        ' Return skips the cellset storage below, so mvarCellSet keeps its earlier
                        ' value.
                        OnPropertyChanged(PropertyEnum.ExecuteQueryScalar, Nothing)
                        Return
                    Else

                    End If
                ElseIf MyAxesCount = 1 Then
                    ' A single-axis cellset is empty only when that axis has no positions.
                    MyEmptyCellset = (MyCellSet.Axes(0).Positions.Count = 0)
                ElseIf MyAxesCount = 2 Then
                    ' With two axes, the result counts as empty here only when both axes have no
                    ' positions. For example, 5 columns and 0 rows gives False AndAlso True =
                    ' False, so it continues to the display path.
                    MyEmptyCellset = (MyCellSet.Axes(0).Positions.Count = 0) AndAlso (MyCellSet.Axes(1).Positions.Count = 0)
                ElseIf MyAxesCount > 2 Then

                    ' Results with three or more axes cannot be shown in a two-dimensional grid,
                    ' so they become an application error built from the localized Z0004 message.
                    Dim mvarLastError As VirtualErrorInfoBase = New ApplicationError(ErrorTypeEnum.exAPPLICATION, _
                                    ErrorSeverityEnum.esERROR, _
                                    65535, _
                                    My.Resources.CubePlayerLocalization.Z0004_CELLSET_MORE_AXIS, _
                                    "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                                    "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbNewLine & _
                                    "Function: ExecuteQuery()")
                    ' The error is reported and the method returns without touching the grid or
                    ' the stored cellset.
                    OnPropertyChanged(PropertyEnum.ErrorQuery, mvarLastError)
                    Return

                End If

                ' The non-empty path. For internal queries it swaps the result object, then stores
                ' the cellset and merges measure settings.
                If (Not MyEmptyCellset) Then

                    Dim MyLastQueryMeasures As QueryMeasures = Nothing
                    ' This uses the argument flag. The empty branch further down reads
                    ' CPAsynQuery.IsInternalQuery instead.
                    If MyIsInternalQuery Then

                        ' The outgoing measures are cloned before CleanupALL and the swap, so
                        ' their exception settings can still be read after QueryTableResult points
                        ' to the internal result.
                        If QueryTableResult.IsExceptionDefined Then MyLastQueryMeasures = QueryTableResult.QueryMeasures.Clone

                        ' Listeners are asked to save the grid layout before the current result is
                        ' cleaned up and replaced.
                        Me.OnPropertyChanged(PropertyEnum.SaveGridLayout, Nothing)
                        'Cleanup
                        QueryTableResult.CleanupALL()
                        'Reset to New Pivot
                        QueryTableResult = mvarIntenalQueryTableResult
                        QueryTableResult.CPAsynQuery = mvarIntenalQueryTableResult.CPAsynQuery
                    End If
                    ' Failures while attaching the cellset or reading the execution time are
                    ' swallowed, so the display mode default and the measure merge below still
                    ' run.
                    Try
                        mvarCellSet = MyCellSet
                        mvarQueryTableResult.CellSet = MyCellSet

                        ' The execution time comes from CPAsynQuery, not from the cellset
                        ' argument.
                        mvarQueryExecutionTime = CPAsynQuery.QueryExecutionTime

                    Catch ex As Exception

                    End Try


                    '05.04.2012
                    If (mvarDisplayMode = DisplayModeEnum.displayUndefined) Then mvarDisplayMode = DisplayModeEnum.displayTABLE

                    ' Exception settings are restored by matching measure captions. Only measures
                    ' whose earlier copy had IsExceptionDefined take over its minimum and maximum
                    ' values and colours; all others keep their new defaults.
                    If Not (MyLastQueryMeasures Is Nothing) Then
                        For Each ITEM As QueryMeasure In DirectCast(QueryTableResult.QueryMeasures, System.Collections.IEnumerable)
                            ' GetByCaption presumably finds nothing for a measure that no longer
                            ' appears in the new result, and that measure is then skipped.
                            Dim MYmeasure As QueryMeasure = MyLastQueryMeasures.GetByCaption(ITEM.MeasureCaption)
                            If Not (MYmeasure Is Nothing) Then
                                ' Because IsExceptionDefined is already True inside this block,
                                ' the assignment below always sets it to True.
                                If MYmeasure.IsExceptionDefined Then
                                    ITEM.IsExceptionDefined = MYmeasure.IsExceptionDefined
                                    ITEM.MinimumValue = MYmeasure.MinimumValue
                                    ITEM.MinimumBackColor = MYmeasure.MinimumBackColor
                                    ITEM.MinimumForeColor = MYmeasure.MinimumForeColor

                                    ITEM.MaximumValue = MYmeasure.MaximumValue
                                    ITEM.MaximumBackColor = MYmeasure.MaximumBackColor
                                    ITEM.MaximumForeColor = MYmeasure.MaximumForeColor
                                End If
                            End If
                        Next
                    End If

                    'Suppress Execute Query on Grid 06.09.2011
                    '-----------------------------------------
                    If MyIsInternalQuery AndAlso _
                        Not (mvarIntenalQueryMeasures Is Nothing) AndAlso _
                        Not (mvarQueryTableResult.QueryMeasures Is Nothing) AndAlso _
                        mvarQueryTableResult.QueryMeasures.Count > 0 AndAlso _
                        mvarIntenalQueryMeasures.Count > 0 AndAlso _
                        mvarQueryTableResult.QueryMeasures.Count = mvarIntenalQueryMeasures.Count Then

                        ' This merge runs only for internal queries when both measure lists are
                        ' non-empty and equal in length. For example, 3 stored and 3 new measures
                        ' merge, while 3 and 4 skip it entirely. Each stored measure is compared
                        ' by MeasureName against every new measure.
                        For Each V As QueryMeasure In DirectCast(mvarIntenalQueryMeasures, System.Collections.IEnumerable)

                            For i As Integer = 0 To mvarQueryTableResult.QueryMeasures.Count - 1
                                ' Only stored measures with IsExceptionDefined are copied, so a
                                ' new measure keeps its own settings when its stored match has
                                ' none.
                                If V.MeasureName.Equals(mvarQueryTableResult.QueryMeasures(i).MeasureName) AndAlso V.IsExceptionDefined Then


                                    mvarQueryTableResult.QueryMeasures(i).IsExceptionDefined = V.IsExceptionDefined
                                    mvarQueryTableResult.QueryMeasures(i).MaximumBackColor = V.MaximumBackColor
                                    mvarQueryTableResult.QueryMeasures(i).MaximumForeColor = V.MaximumForeColor
                                    mvarQueryTableResult.QueryMeasures(i).MaximumValue = V.MaximumValue
                                    mvarQueryTableResult.QueryMeasures(i).MinimumBackColor = V.MinimumBackColor
                                    mvarQueryTableResult.QueryMeasures(i).MinimumForeColor = V.MinimumForeColor
                                    mvarQueryTableResult.QueryMeasures(i).MinimumValue = V.MinimumValue
                                    ' ExcludeEmptyCells is carried over only on this name-based
                                    ' merge, not on the caption-based restore above.
                                    mvarQueryTableResult.QueryMeasures(i).ExcludeEmptyCells = V.ExcludeEmptyCells
                                End If

                            Next

                        Next


                    End If

                    ' The flag marks that a cellset is attached. Displaying it is left to other
                    ' code.
                    mvarIsDisplayAvailable = True


                Else

                    ' An empty result becomes an application error using the localized
                    ' empty-cellset message. A blank scalar from the no-axis branch also ends
                    ' here.
                    Dim mvarLastError As VirtualErrorInfoBase = New ApplicationError(ErrorTypeEnum.exAPPLICATION, _
                                       ErrorSeverityEnum.esERROR, _
                                       65535, _
                                       My.Resources.CubePlayerLocalization.MESSAGE_EMPTY_CELLSET, _
                                       "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                                       "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbNewLine & _
                                       "Function: ExecuteQuery()")

                    ' The grid is cleared so that rows from the previous query are not shown next
                    ' to the empty-result error.
                    GridHelperClass.ClearGrid(GridQueryResults)

                    OnPropertyChanged(PropertyEnum.ErrorQuery, mvarLastError)

                    ' Save History for Empty Query
                    Dim MyIsIternalQuery As Boolean = False
                    ' The internal flag is read from CPAsynQuery, and defaults to False when there
                    ' is no async query, so no history is written in that case.
                    If Not (CPAsynQuery Is Nothing) Then
                        MyIsIternalQuery = CPAsynQuery.IsInternalQuery
                    End If
                    ' A history entry is written only for internal queries and only when a history
                    ' list exists.
                    If MyIsIternalQuery AndAlso Not (mvarQueryHistories Is Nothing) Then

                        Dim MyQuery As QueryHistory
                        mvarQueryExecutionTime = CPAsynQuery.QueryExecutionTime
                        If Not (mvarQueryInternalBase Is Nothing) Then

                            ' When internal-query details are known, the entry takes their drill
                            ' type and names, so the empty result is recorded against the item
                            ' that produced it.
                            MyQuery = New QueryHistory(mvarQueryHistories.Parent, mvarQueryInternalBase.InternalDrillType)
                            MyQuery.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                            ' mvarQueryExecutionTime holds the time read from this query above.
                            MyQuery.QueryExecutionTime = mvarQueryExecutionTime
                            MyQuery.QueryParseTime = QueryTableResult.QueryParseTime
                            ' The data and grid preparation times are 0 because no data was
                            ' prepared or drawn for an empty result.
                            MyQuery.QueryPrepareDataTime = 0
                            MyQuery.QueryPrepareGridTime = 0
                            MyQuery.ShortName = mvarQueryInternalBase.ShortName
                            MyQuery.ItemUniqueName = mvarQueryInternalBase.ItemUniqueName
                            MyQuery.FriendlyName = mvarQueryInternalBase.FriendlyName
                        Else
                            ' Without internal-query details, the entry is a generic
                            ' INTERNAL_QUERY labelled "Empty CellSet" with a localized friendly
                            ' name.
                            MyQuery = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.INTERNAL_QUERY)
                            MyQuery.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                            MyQuery.QueryExecutionTime = mvarQueryExecutionTime
                            MyQuery.QueryParseTime = QueryTableResult.QueryParseTime
                            MyQuery.QueryPrepareDataTime = 0
                            MyQuery.QueryPrepareGridTime = 0
                            MyQuery.ShortName = "Empty CellSet"
                            MyQuery.ItemUniqueName = "Empty CellSet"
                            MyQuery.FriendlyName = My.Resources.CubePlayerLocalization.Z0008_EMPTY_CELLSET

                        End If

                        ' The history entry is passed to listeners as the data of
                        ' ExecuteQueryHistory.
                        OnPropertyChanged(PropertyEnum.ExecuteQueryHistory, MyQuery)
                    End If

                End If


            Catch ex As Exception
                ' Unexpected errors anywhere in the classification are passed to Utility.E rather
                ' than propagated.
                GarroTix.Orion.Utility.E(ex)

            End Try

        Catch ex As Exception
            ' The outer handler also covers the compare-to reset and the result-object check.
            GarroTix.Orion.Utility.E(ex)

        End Try


    End Sub

    ''' <summary>
    ''' Dispatches notifications from the async query. Anything that throws, including a value that
    ''' is not a PropertyEnum, ends in the Catch, which passes it to Utility.E.
    ''' </summary>
    Private Sub PropertyCallChanged(ByVal MyProperty As Object, ByRef MyData As Object)

        Try

            ' MyProperty arrives as Object and is cast so the Select Case can branch on it.
            Select Case CType(MyProperty, PropertyEnum)

                ' Cancel and executing notifications are forwarded unchanged, with no data.
                Case PropertyEnum.CancelQuery
                    OnPropertyChanged(MyProperty, Nothing)

                Case PropertyEnum.ExecutingQuery
                    OnPropertyChanged(MyProperty, Nothing)

                ' Same classification as OnExecutionCompleted, but the inputs come from
                ' CPAsynQuery. There is no result-object check and no caption-based restore, and a
                ' non-empty result is displayed directly.
                Case PropertyEnum.ExecutionCompleted

                    Me.OnPropertyChanged(PropertyEnum.ResetAndHideCompareTo, Nothing)

                    Dim CellSetResult As String = ""
                    Dim MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet

                    ' This assumes CPAsynQuery is set. If it is Nothing, the exception ends in the
                    ' Catch.
                    MyCellSet = CPAsynQuery.Cellset


                    ' A missing cellset is reported with CPAsynQuery.LastError, or with Nothing
                    ' when no error was recorded.
                    If MyCellSet Is Nothing Then

                        If Not (CPAsynQuery.LastError Is Nothing) Then
                            OnPropertyChanged(PropertyEnum.ErrorQuery, CPAsynQuery.LastError)

                        Else
                            OnPropertyChanged(PropertyEnum.ErrorQuery, Nothing)
                        End If
                        Exit Sub
                    End If

                    Dim MyAxesCount As Integer
                    MyAxesCount = MyCellSet.Axes.Count
                    Dim MyEmptyCellset As Boolean
                    ' A blank scalar falls through to the empty-cellset error, as in
                    ' OnExecutionCompleted.
                    If MyAxesCount = 0 Then

                        MyEmptyCellset = True

                        ' Return the scalar value
                        Dim TempResult As String = ""
                        If Not (MyCellSet(0) Is Nothing) AndAlso Not (MyCellSet(0).FormattedValue Is Nothing) Then TempResult = MyCellSet(0).FormattedValue

                        If TempResult <> "" Then

                            Dim dlg = New DialogResultEmptyCellset()
                            dlg.ImageList16 = Me.ImageList16
                            dlg.ImageList16Olap = Me.ImageList16Olap
                            dlg.SetButtonIcons()

                            dlg.txtResult.Text = TempResult
                            dlg.ShowDialog(Me)
                            dlg.Close()
                            dlg.Dispose()
                            dlg = Nothing
                            Me.Refresh()
                            GridHelperClass.ClearGrid(GridQueryResults)


                            OnPropertyChanged(PropertyEnum.ExecuteQueryScalar, Nothing)
                            Exit Sub
                        Else

                        End If
                    ElseIf MyAxesCount = 1 Then
                        MyEmptyCellset = (MyCellSet.Axes(0).Positions.Count = 0)
                    ElseIf MyAxesCount = 2 Then
                        ' Here two axes count as empty when either axis has no positions. For
                        ' example, 5 columns and 0 rows gives False Or True = True, so the result
                        ' becomes the empty-cellset error.
                        MyEmptyCellset = (MyCellSet.Axes(0).Positions.Count = 0) Or (MyCellSet.Axes(1).Positions.Count = 0)
                    ElseIf MyAxesCount > 2 Then

                        Dim mvarLastError As VirtualErrorInfoBase = New ApplicationError(ErrorTypeEnum.exAPPLICATION, _
                                        ErrorSeverityEnum.esERROR, _
                                        65535, _
                                        My.Resources.CubePlayerLocalization.Z0004_CELLSET_MORE_AXIS, _
                                        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                                        "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbNewLine & _
                                        "Function: ExecuteQuery()")
                        OnPropertyChanged(PropertyEnum.ErrorQuery, mvarLastError)
                        Exit Sub

                    End If

                    If (Not MyEmptyCellset) Then
                        ' For internal queries, the grid layout is saved and the current result is
                        ' cleaned up before it is replaced by the internal result.
                        If CPAsynQuery.IsInternalQuery Then
                            Me.OnPropertyChanged(PropertyEnum.SaveGridLayout, Nothing)

                            'Cleanup 
                            QueryTableResult.CleanupALL()
                            'Reset to New Pivot

                            QueryTableResult = mvarIntenalQueryTableResult
                            QueryTableResult.CPAsynQuery = mvarIntenalQueryTableResult.CPAsynQuery

                        End If

                        ' The execution time is read after the swap and before the cellset is
                        ' attached.
                        mvarQueryExecutionTime = CPAsynQuery.QueryExecutionTime

                        mvarCellSet = MyCellSet
                        mvarQueryTableResult.CellSet = MyCellSet

                        '05.04.2012
                        If (mvarDisplayMode = DisplayModeEnum.displayUndefined) Then mvarDisplayMode = DisplayModeEnum.displayTABLE

                        'Suppress Execute Query on Grid 06.09.2011

                        If CPAsynQuery.IsInternalQuery AndAlso _
                            Not (mvarIntenalQueryMeasures Is Nothing) AndAlso _
                            Not (mvarQueryTableResult.QueryMeasures Is Nothing) AndAlso _
                            mvarQueryTableResult.QueryMeasures.Count > 0 AndAlso _
                            mvarIntenalQueryMeasures.Count > 0 AndAlso _
                            mvarQueryTableResult.QueryMeasures.Count = mvarIntenalQueryMeasures.Count Then

                            ' This is the same name-based merge of stored measure exception
                            ' settings used in OnExecutionCompleted, under the same count
                            ' conditions.
                            For Each V As QueryMeasure In DirectCast(mvarIntenalQueryMeasures, System.Collections.IEnumerable)

                                For i As Integer = 0 To mvarQueryTableResult.QueryMeasures.Count - 1
                                    If V.MeasureName.Equals(mvarQueryTableResult.QueryMeasures(i).MeasureName) AndAlso V.IsExceptionDefined Then

                                        mvarQueryTableResult.QueryMeasures(i).IsExceptionDefined = V.IsExceptionDefined
                                        mvarQueryTableResult.QueryMeasures(i).MaximumBackColor = V.MaximumBackColor
                                        mvarQueryTableResult.QueryMeasures(i).MaximumForeColor = V.MaximumForeColor
                                        mvarQueryTableResult.QueryMeasures(i).MaximumValue = V.MaximumValue
                                        mvarQueryTableResult.QueryMeasures(i).MinimumBackColor = V.MinimumBackColor
                                        mvarQueryTableResult.QueryMeasures(i).MinimumForeColor = V.MinimumForeColor
                                        mvarQueryTableResult.QueryMeasures(i).MinimumValue = V.MinimumValue
                                        mvarQueryTableResult.QueryMeasures(i).ExcludeEmptyCells = V.ExcludeEmptyCells
                                    End If


                                Next

                            Next

                        End If

                        ' The cellset is displayed immediately, passing whether it came from an
                        ' internal query.
                        DisplayCellSet(CPAsynQuery.IsInternalQuery)

                    Else

                        ' An empty result is reported, and a history entry is recorded when the
                        ' query was internal and a history list exists.
                        Dim mvarLastError As VirtualErrorInfoBase = New ApplicationError(ErrorTypeEnum.exAPPLICATION, _
                                           ErrorSeverityEnum.esERROR, _
                                           65535, _
                                           My.Resources.CubePlayerLocalization.MESSAGE_EMPTY_CELLSET, _
                                           "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                                           "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbNewLine & _
                                           "Function: ExecuteQuery()")

                        GridHelperClass.ClearGrid(GridQueryResults)

                        OnPropertyChanged(PropertyEnum.ErrorQuery, mvarLastError)

                        ' Save History for Empty Query
                        If CPAsynQuery.IsInternalQuery AndAlso Not (mvarQueryHistories Is Nothing) Then

                            ' The history entry is built the same way as in OnExecutionCompleted.
                            ' It uses the internal-query details when present, otherwise generic
                            ' "Empty CellSet" names.
                            Dim MyQuery As QueryHistory
                            mvarQueryExecutionTime = CPAsynQuery.QueryExecutionTime
                            If Not (mvarQueryInternalBase Is Nothing) Then

                                MyQuery = New QueryHistory(mvarQueryHistories.Parent, mvarQueryInternalBase.InternalDrillType)
                                MyQuery.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                                MyQuery.QueryExecutionTime = mvarQueryExecutionTime
                                MyQuery.QueryParseTime = QueryTableResult.QueryParseTime
                                MyQuery.QueryPrepareDataTime = 0
                                MyQuery.QueryPrepareGridTime = 0
                                MyQuery.ShortName = mvarQueryInternalBase.ShortName
                                MyQuery.ItemUniqueName = mvarQueryInternalBase.ItemUniqueName
                                MyQuery.FriendlyName = mvarQueryInternalBase.FriendlyName
                            Else
                                MyQuery = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.INTERNAL_QUERY)
                                MyQuery.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                                MyQuery.QueryExecutionTime = mvarQueryExecutionTime
                                MyQuery.QueryParseTime = QueryTableResult.QueryParseTime
                                MyQuery.QueryPrepareDataTime = 0
                                MyQuery.QueryPrepareGridTime = 0
                                MyQuery.ShortName = "Empty CellSet"
                                MyQuery.ItemUniqueName = "Empty CellSet"
                                MyQuery.FriendlyName = My.Resources.CubePlayerLocalization.Z0008_EMPTY_CELLSET

                            End If

                            OnPropertyChanged(PropertyEnum.ExecuteQueryHistory, MyQuery)
                        End If

                    End If

                ' An error notification stops the async query, clears the grid and drops the
                ' stored cellset, so no stale result stays on display.
                Case PropertyEnum.ErrorQuery
                    ' The thread is cancelled only when an async query exists.
                    If Not CPAsynQuery Is Nothing Then CPAsynQuery.CancelThread()
                    GridHelperClass.ClearGrid(GridQueryResults)
                    mvarCellSet = Nothing
                    ' ErrorQuery is re-raised only when an error was recorded, so a failure
                    ' without an error object clears the grid silently.
                    If Not (CPAsynQuery.LastError Is Nothing) Then
                        OnPropertyChanged(PropertyEnum.ErrorQuery, CPAsynQuery.LastError)

                    End If

            End Select
        Catch ex As Exception
            ' Anything thrown while dispatching, including failures inside listeners called
            ' through OnPropertyChanged, is handed to Utility.E.
            GarroTix.Orion.Utility.E(ex)

        Finally

        End Try

    End Sub

#End Region

End Class

End Namespace
