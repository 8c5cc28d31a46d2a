' Rebuilds the table's current MDX query so that the row axis, the column axis or both are
' expanded through QueryTableResult.GetDimensionMdxCommand, then runs the result as an internal
' query. Each enumerate method reads the shared QueryTableResult, builds a pipe-delimited command
' from the WITH, SELECT, axis, FROM and WHERE pieces, passes it through
' CommonRoutines.OptimizeMdxCommand and appends any cell properties. Before ExecuteInternalQuery
' is called, it stores a fresh QueryHistory in mvarQueryInternalBase so the run carries a label.
' OnClearSumAndAverage clears the table operations and reruns the query they were built on. The
' remaining members are empty overridable hooks for measure calculations such as difference, sum,
' percent, rank and average.
Imports System.Math

Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Controls
Imports GarroTix.WinForms
Imports GarroTix.Utility
Imports GarroTix.Connectors
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Visualization
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports ADomd80.AdomdConstants
Imports GarroTix.Common.CommonDefinitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CubePlayerUtility
Imports GarroTix.MiniGraph
Imports GarroTix.Orion
Imports GarroTix.Common.Debugging

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource


    ''' <summary>
    ''' Expands only the row axis: the column axis is reused as stored, while the rows are
    ''' regenerated by GetDimensionMdxCommand(RowAxis, True).
    ''' </summary>
    Public Sub OnEnumerateRow()

        Dim sMDX_Columns As String = ""

        Dim sMDX_Columns_DimensionProperties As String = ""
        Dim sMDX_Rows As String = ""
        Dim sMDX_Rows_DimensionProperties As String = ""
        Dim sMDX As String = ""

        ' Nothing is built without a query result, a current cube and a returned cell set; the
        ' method simply returns with no query and no history entry.
        If QueryTableResult Is Nothing Then
            Return
        End If

        If mvarCurrentCube Is Nothing Then
            Return
        End If

        If QueryTableResult.CellSet Is Nothing Then
            Return
        End If

        ' A column axis is read only when at least one axis object exists, and a row axis only
        ' when there are two or more, so a one-axis result goes to the single-axis branch below.
        If QueryTableResult.QueryAxisObjects.Count > 0 Then
            ' Columns keep their existing set text without dimension properties; any dimension
            ' properties are collected separately and written in their own DIMENSION PROPERTIES
            ' clause.
            sMDX_Columns = QueryTableResult.QueryAxisObjects(TableAxisIndexEnum.ColumnAxis).NoDimensionPropertiesString
            sMDX_Columns_DimensionProperties = sMDX_Columns_DimensionProperties & QueryTableResult.QueryAxisObjects(TableAxisIndexEnum.ColumnAxis).DimensionPropertiesString(True)
        End If

        ' The row set is regenerated here instead of reusing NoDimensionPropertiesString, and that
        ' difference is what makes this method enumerate rows.
        If QueryTableResult.QueryAxisObjects.Count > 1 Then
            sMDX_Rows = QueryTableResult.GetDimensionMdxCommand(TableAxisIndexEnum.RowAxis, True)

            sMDX_Rows_DimensionProperties = sMDX_Rows_DimensionProperties & QueryTableResult.QueryAxisObjects(TableAxisIndexEnum.RowAxis).DimensionPropertiesString(True)
        End If


        ''enumerate both
        If sMDX_Rows <> "" AndAlso sMDX_Columns <> "" Then


            ' Two-axis case. For example, with no WITH clause, NON EMPTY on both axes, no
            ' dimension properties and a WHERE clause W, the text becomes "SELECT|NON
            ' EMPTY|cols|ON AXIS(0)|,|NON EMPTY|rows|ON AXIS(1)|FROM|cube|WHERE|W".
            If QueryTableResult.WithClause <> "" Then
                sMDX = sMDX & "WITH|" & QueryTableResult.WithClause & "|"
            End If
            sMDX = sMDX & "SELECT|"

            If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                sMDX = sMDX & "NON EMPTY|"
            End If

            sMDX = sMDX & sMDX_Columns & "|"
            If sMDX_Columns_DimensionProperties <> "" Then
                sMDX = sMDX & "DIMENSION PROPERTIES|"
                sMDX = sMDX & sMDX_Columns_DimensionProperties & "|"
            End If
            sMDX = sMDX & "ON AXIS(0)|"

            ' The comma separates the axis 0 definition from the axis 1 definition, so it must
            ' come after "ON AXIS(0)" and before the row set.
            sMDX = sMDX & ",|"

            If QueryTableResult.IsNonEmptyDefinedOnRow Then
                sMDX = sMDX & "NON EMPTY|"
            End If

            sMDX = sMDX & sMDX_Rows & "|"
            If sMDX_Rows_DimensionProperties <> "" Then
                sMDX = sMDX & "DIMENSION PROPERTIES|"
                sMDX = sMDX & sMDX_Rows_DimensionProperties & "|"
            End If
            sMDX = sMDX & "ON AXIS(1)|"

        Else

            ' Only a column axis yields a query. If the column text is empty, sMDX stays empty and
            ' nothing runs, even when a row axis exists.
            If sMDX_Columns <> "" Then

                If QueryTableResult.WithClause <> "" Then
                    sMDX = sMDX & "WITH|" & QueryTableResult.WithClause & "|"
                End If

                sMDX = sMDX & "SELECT|"

                If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                    sMDX = sMDX & "NON EMPTY|"
                End If

                sMDX = sMDX & sMDX_Columns & "|"
                If sMDX_Columns_DimensionProperties <> "" Then
                    sMDX = sMDX & "DIMENSION PROPERTIES|"
                    sMDX = sMDX & sMDX_Columns_DimensionProperties & "|"
                End If
                sMDX = sMDX & "ON AXIS(0)|"
            End If


        End If

        ' FROM and WHERE are added only when a SELECT was built. Otherwise an empty sMDX skips
        ' every remaining step.
        If sMDX <> "" Then

            sMDX = sMDX & "FROM|"
            sMDX = sMDX & QueryTableResult.CubeName & "|"

            If QueryTableResult.WhereClause <> "" Then
                ' WHERE is the last fragment and has no trailing pipe, unlike every earlier piece.
                sMDX = sMDX & "WHERE|" & QueryTableResult.WhereClause
            End If


            ' The whole pipe-delimited command goes to OptimizeMdxCommand, and its result replaces
            ' sMDX before anything else is appended.
            sMDX = CommonRoutines.OptimizeMdxCommand(sMDX)

        End If

        ' sMDX is tested again because it now holds the value returned by OptimizeMdxCommand.
        If sMDX <> "" Then


            If QueryTableResult.CellPropertiesClause <> "" Then
                ' CELL PROPERTIES is added after optimization, separated by line breaks rather
                ' than pipes, so this clause never passes through OptimizeMdxCommand.
                sMDX = sMDX & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause
            End If

            If Not mvarQueryInternalBase Is Nothing Then
                mvarQueryInternalBase = Nothing

            End If

            ' A new Enumerate-type history entry, parented to the same owner as
            ' mvarQueryHistories, is assigned before the query runs, so the run is labelled as an
            ' enumeration rather than as the previous internal operation.
            mvarQueryInternalBase = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.Enumerate)
            mvarQueryInternalBase.ShortName = "Enumerate"
            mvarQueryInternalBase.ItemUniqueName = "Enumerate"
            ' The visible label is the localized row-enumerate menu text followed by "()".
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0032_MENU_ENUMERATE_ROW & "()"


            Me.ExecuteInternalQuery(sMDX, False)

        End If


    End Sub


    ''' <summary>
    ''' Mirror of OnEnumerateRow: here the column axis is regenerated and the row axis is reused as
    ''' stored.
    ''' </summary>
    Public Sub OnEnumerateColumn()

        Dim sMDX_Columns As String = ""

        Dim sMDX_Columns_DimensionProperties As String = ""
        Dim sMDX_Rows As String = ""
        Dim sMDX_Rows_DimensionProperties As String = ""
        Dim sMDX As String = ""

        If QueryTableResult Is Nothing Then
            Return
        End If

        If mvarCurrentCube Is Nothing Then
            Return
        End If

        If QueryTableResult.CellSet Is Nothing Then
            Return
        End If

        If QueryTableResult.QueryAxisObjects.Count > 0 Then
            ' Regenerating the column set with GetDimensionMdxCommand is what makes this method
            ' enumerate columns.
            sMDX_Columns = QueryTableResult.GetDimensionMdxCommand(TableAxisIndexEnum.ColumnAxis, True)

            sMDX_Columns_DimensionProperties = sMDX_Columns_DimensionProperties & QueryTableResult.QueryAxisObjects(TableAxisIndexEnum.ColumnAxis).DimensionPropertiesString(True)

        End If

        If QueryTableResult.QueryAxisObjects.Count > 1 Then
            ' Rows keep their existing set text, and their dimension properties go into a separate
            ' clause as they do for columns.
            sMDX_Rows = QueryTableResult.QueryAxisObjects(TableAxisIndexEnum.RowAxis).NoDimensionPropertiesString
            sMDX_Rows_DimensionProperties = sMDX_Rows_DimensionProperties & QueryTableResult.QueryAxisObjects(TableAxisIndexEnum.RowAxis).DimensionPropertiesString(True)
        End If


        ''enumerate both
        If sMDX_Rows <> "" AndAlso sMDX_Columns <> "" Then


            If QueryTableResult.WithClause <> "" Then
                sMDX = sMDX & "WITH|" & QueryTableResult.WithClause & "|"
            End If
            sMDX = sMDX & "SELECT|"

            If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                sMDX = sMDX & "NON EMPTY|"
            End If

            sMDX = sMDX & sMDX_Columns & "|"
            If sMDX_Columns_DimensionProperties <> "" Then
                sMDX = sMDX & "DIMENSION PROPERTIES|"
                sMDX = sMDX & sMDX_Columns_DimensionProperties & "|"
            End If
            sMDX = sMDX & "ON AXIS(0)|"

            sMDX = sMDX & ",|"

            If QueryTableResult.IsNonEmptyDefinedOnRow Then
                sMDX = sMDX & "NON EMPTY|"
            End If

            sMDX = sMDX & sMDX_Rows & "|"
            If sMDX_Rows_DimensionProperties <> "" Then
                sMDX = sMDX & "DIMENSION PROPERTIES|"
                sMDX = sMDX & sMDX_Rows_DimensionProperties & "|"
            End If
            sMDX = sMDX & "ON AXIS(1)|"

        Else

            ' When there is no row axis, the expanded column axis alone forms the query. As in the
            ' other methods, an empty column text leaves sMDX empty and nothing runs.
            If sMDX_Columns <> "" Then

                If QueryTableResult.WithClause <> "" Then
                    sMDX = sMDX & "WITH|" & QueryTableResult.WithClause & "|"
                End If

                sMDX = sMDX & "SELECT|"

                If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                    sMDX = sMDX & "NON EMPTY|"
                End If

                sMDX = sMDX & sMDX_Columns & "|"
                If sMDX_Columns_DimensionProperties <> "" Then
                    sMDX = sMDX & "DIMENSION PROPERTIES|"
                    sMDX = sMDX & sMDX_Columns_DimensionProperties & "|"
                End If
                sMDX = sMDX & "ON AXIS(0)|"
            End If


        End If

        If sMDX <> "" Then

            sMDX = sMDX & "FROM|"
            sMDX = sMDX & QueryTableResult.CubeName & "|"

            If QueryTableResult.WhereClause <> "" Then
                sMDX = sMDX & "WHERE|" & QueryTableResult.WhereClause
            End If


            sMDX = CommonRoutines.OptimizeMdxCommand(sMDX)

        End If

        If sMDX <> "" Then


            If QueryTableResult.CellPropertiesClause <> "" Then
                sMDX = sMDX & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause
            End If

            If Not mvarQueryInternalBase Is Nothing Then
                mvarQueryInternalBase = Nothing

            End If

            mvarQueryInternalBase = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.Enumerate)
            mvarQueryInternalBase.ShortName = "Enumerate"
            mvarQueryInternalBase.ItemUniqueName = "Enumerate"
            ' The label uses the column-enumerate menu text, so the history entry tells this run
            ' apart from a row enumeration.
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0032_MENU_ENUMERATE_COL & "()"


            Me.ExecuteInternalQuery(sMDX, False)

        End If


    End Sub

    ''' <summary>
    ''' Expands both axes: row and column sets are each regenerated by GetDimensionMdxCommand, and
    ''' the rest of the assembly matches the other two enumerate methods.
    ''' </summary>
    Public Sub OnEnumerateBoth()

        Dim sMDX_Columns As String = ""

        Dim sMDX_Columns_DimensionProperties As String = ""
        Dim sMDX_Rows As String = ""
        Dim sMDX_Rows_DimensionProperties As String = ""
        Dim sMDX As String = ""

        If QueryTableResult Is Nothing Then
            Return
        End If

        If mvarCurrentCube Is Nothing Then
            Return
        End If

        If QueryTableResult.CellSet Is Nothing Then
            Return
        End If

        If QueryTableResult.QueryAxisObjects.Count > 0 Then
            sMDX_Columns = QueryTableResult.GetDimensionMdxCommand(TableAxisIndexEnum.ColumnAxis, True)

            sMDX_Columns_DimensionProperties = sMDX_Columns_DimensionProperties & QueryTableResult.QueryAxisObjects(TableAxisIndexEnum.ColumnAxis).DimensionPropertiesString(True)

        End If

        If QueryTableResult.QueryAxisObjects.Count > 1 Then
            ' With both sets regenerated, a one-axis result still goes to the single-axis branch
            ' below, which expands columns only.
            sMDX_Rows = QueryTableResult.GetDimensionMdxCommand(TableAxisIndexEnum.RowAxis, True)

            sMDX_Rows_DimensionProperties = sMDX_Rows_DimensionProperties & QueryTableResult.QueryAxisObjects(TableAxisIndexEnum.RowAxis).DimensionPropertiesString(True)
        End If


        ''enumerate both
        If sMDX_Rows <> "" AndAlso sMDX_Columns <> "" Then


            If QueryTableResult.WithClause <> "" Then
                sMDX = sMDX & "WITH|" & QueryTableResult.WithClause & "|"
            End If
            sMDX = sMDX & "SELECT|"

            If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                sMDX = sMDX & "NON EMPTY|"
            End If

            sMDX = sMDX & sMDX_Columns & "|"
            If sMDX_Columns_DimensionProperties <> "" Then
                sMDX = sMDX & "DIMENSION PROPERTIES|"
                sMDX = sMDX & sMDX_Columns_DimensionProperties & "|"
            End If
            sMDX = sMDX & "ON AXIS(0)|"

            sMDX = sMDX & ",|"

            If QueryTableResult.IsNonEmptyDefinedOnRow Then
                sMDX = sMDX & "NON EMPTY|"
            End If

            sMDX = sMDX & sMDX_Rows & "|"
            If sMDX_Rows_DimensionProperties <> "" Then
                sMDX = sMDX & "DIMENSION PROPERTIES|"
                sMDX = sMDX & sMDX_Rows_DimensionProperties & "|"
            End If
            sMDX = sMDX & "ON AXIS(1)|"

        Else

            If sMDX_Columns <> "" Then

                If QueryTableResult.WithClause <> "" Then
                    sMDX = sMDX & "WITH|" & QueryTableResult.WithClause & "|"
                End If

                sMDX = sMDX & "SELECT|"

                If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                    sMDX = sMDX & "NON EMPTY|"
                End If

                sMDX = sMDX & sMDX_Columns & "|"
                If sMDX_Columns_DimensionProperties <> "" Then
                    sMDX = sMDX & "DIMENSION PROPERTIES|"
                    sMDX = sMDX & sMDX_Columns_DimensionProperties & "|"
                End If
                sMDX = sMDX & "ON AXIS(0)|"
            End If


        End If

        If sMDX <> "" Then

            sMDX = sMDX & "FROM|"
            sMDX = sMDX & QueryTableResult.CubeName & "|"

            If QueryTableResult.WhereClause <> "" Then
                sMDX = sMDX & "WHERE|" & QueryTableResult.WhereClause
            End If


            sMDX = CommonRoutines.OptimizeMdxCommand(sMDX)

        End If

        If sMDX <> "" Then


            If QueryTableResult.CellPropertiesClause <> "" Then
                sMDX = sMDX & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause
            End If

            If Not mvarQueryInternalBase Is Nothing Then
                mvarQueryInternalBase = Nothing

            End If

            mvarQueryInternalBase = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.Enumerate)
            mvarQueryInternalBase.ShortName = "Enumerate"
            mvarQueryInternalBase.ItemUniqueName = "Enumerate"
            ' The label joins the row and column menu texts with " & " and has no "()" suffix,
            ' unlike the single-axis variants.
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0032_MENU_ENUMERATE_ROW & " & " & My.Resources.CubePlayerLocalization.Z0032_MENU_ENUMERATE_COL


            Me.ExecuteInternalQuery(sMDX, False)

        End If


    End Sub

    ''' <summary>
    ''' Empty in this class. Derived classes may override these descendant-preparation hooks, and
    ''' because MyTableCell is passed ByRef, an override can replace the caller's cell reference.
    ''' </summary>
    Protected Overridable Sub PrepareDescendantLevelsExtended(ByRef MyTableCell As Object)

    End Sub

    Protected Overridable Sub PrepareDescendantMembersExtended(ByRef MyTableCell As Object)

    End Sub

    Protected Overridable Sub PrepareDescendantLevelsExtendedFast(ByRef MyTableCell As Object)

    End Sub


    Protected Overridable Sub PrepareDescendantMembersExtendedFast(ByRef MyTableCell As Object)

    End Sub


    ''' <summary>
    ''' Measure-difference event handlers do nothing here. They exist as override points with the
    ''' standard sender and EventArgs signature so they can be wired to menu events.
    ''' </summary>
    Protected Overridable Sub OnMeasureDifferenceOnly(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnMeasureDifferencePercent(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnMeasureDifferenceIndex(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnMeasureDifference(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' These public difference handlers are also empty and overridable, and they can be called from
    ''' outside the class.
    ''' </summary>
    Public Overridable Sub OnDifferenceOnly(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Public Overridable Sub OnDifferencePercent(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Public Overridable Sub OnDifferenceIndex(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Public Overridable Sub OnDifference(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Sum handlers, right, bottom and all, for measures and plain cells. They are empty override
    ''' points in this class.
    ''' </summary>
    Protected Overridable Sub OnMeasureSumRight(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnMeasureSumBottom(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnMeasureSumAll(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnSumRight(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnSumBottom(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnSumAll(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Percent-in-set handlers are empty override points. The All variants are kept separate from
    ''' the single variants so each can be overridden on its own.
    ''' </summary>
    Protected Overridable Sub OnMeasurePercentInSetAll(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnMeasurePercentInSet(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnPercentInSetAll(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnPercentInSet(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub


    ''' <summary>
    ''' Percent-in-series handlers are empty override points with the same All and single split as
    ''' the percent-in-set group.
    ''' </summary>
    Protected Overridable Sub OnMeasurePercentInSeriesAll(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnMeasurePercentInSeries(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnPercentInSeriesAll(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnPercentInSeries(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub


    ''' <summary>
    ''' Rank handlers are empty and overridable here.
    ''' </summary>
    Protected Overridable Sub OnMeasureRankAll(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    Protected Overridable Sub OnMeasureRank(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    Protected Overridable Sub OnRankAll(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    Protected Overridable Sub OnRank(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub


    ''' <summary>
    ''' Measure-average handlers are empty in this class. Unlike them, OnClearSumAndAverage below
    ''' has a body and runs a query.
    ''' </summary>
    Protected Overridable Sub OnMeasureAverageRight(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub


    Protected Overridable Sub OnMeasureAverageBottom(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    Protected Overridable Sub OnMeasureAverageAll(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    ''' <summary>
    ''' Removes all table operations and reruns the query they were built on, recording the run as a
    ''' ClearSumAndAverage history entry.
    ''' </summary>
    Public Sub OnClearSumAndAverage(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim sOriginalMDX As String = ""

        ' The query to rerun depends on whether operations exist. With one or more, the stored
        ' TableOperationsBaseMDX is used; with none, the result's original MDX is used.
        If CType(Me, IQueryTableStyle).GetValue(Of List(Of String))("TableOperationsList").Count > 0 Then

            ' If operations exist but no base MDX was stored, sOriginalMDX stays empty and that
            ' empty text is still passed to ExecuteInternalQuery.
            If Not String.IsNullOrEmpty(CType(Me, IQueryTableStyle).GetValue(Of String)("TableOperationsBaseMDX")) Then
                sOriginalMDX = CType(Me, IQueryTableStyle).GetValue(Of String)("TableOperationsBaseMDX")
            End If
        Else

            sOriginalMDX = QueryTableResult.OrginalMdx
        End If


        ' The operations are cleared only after the base MDX has been read, because this call
        ' replaces the list with an empty one and the base text with an empty string.
        SetTableOperationsFromDesigner(New List(Of String), "")

        If Not mvarQueryInternalBase Is Nothing Then

            mvarQueryInternalBase = Nothing

        End If

        mvarQueryInternalBase = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.ClearSumAndAverage)
        ' The Replace chain removes "[Measures]", dots and brackets. The literal "Clear Sum and
        ' Avg" contains none of them, so ShortName ends as "Clear Sum and Avg".
        mvarQueryInternalBase.ShortName = Replace("Clear Sum and Avg", "[Measures]", "")
        mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
        mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
        mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
        mvarQueryInternalBase.ItemUniqueName = "Clear Sum and Avg"
        ' For example, the label becomes the localized average-calculations text followed by
        ' "(Clear Sum and Avg)".
        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_AVERAGE_CALCULATIONS & "(" & mvarQueryInternalBase.ShortName & ")"

        ' The base MDX is run as it was read, without going through OptimizeMdxCommand or having
        ' cell properties added.
        ExecuteInternalQuery(sOriginalMDX, False)

    End Sub


    ''' <summary>
    ''' Average handlers for plain cells are empty override points, matching the measure variants
    ''' above.
    ''' </summary>
    Protected Overridable Sub OnAverageRight(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub


    Protected Overridable Sub OnAverageBottom(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    Protected Overridable Sub OnAverageAll(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

End Class
End Namespace
