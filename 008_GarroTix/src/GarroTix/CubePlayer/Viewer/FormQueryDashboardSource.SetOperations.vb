' Menu handlers for set operations between dashboard panels call one of three workers. Difference
' and intersect go to CompareOnRow or CompareOnColumn, with False for difference and True for
' intersect. Union goes to UnionOnAxes, which takes the column flag first and then the row flag.
' UnionOnAxes reads the compared result from the clicked item's Tag and the current result through
' CurrentPanelSource. It builds pipe-separated MDX tokens, passes them through
' CommonRoutines.OptimizeMdxCommand and opens the query with CreateNewWindowByControlKey. Any
' early exit or exception leaves the command empty, so no window opens.
Imports System.Windows.Forms
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Strings

' The union, intersect and difference commands between two panels of the dashboard: each opens
' a query that combines the compared panel's result (the menu's tag) with the current panel's.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource

    Private Sub OnDifferenceRow(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CompareOnRow(sender, False)
    End Sub

    Private Sub OnDifferenceColumn(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CompareOnColumn(sender, False)
    End Sub

    Private Sub OnIntersectRow(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CompareOnRow(sender, True)
    End Sub

    Private Sub OnIntersectColumn(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CompareOnColumn(sender, True)
    End Sub

    Private Sub OnUnionColumn(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UnionOnAxes(sender, True, False)
    End Sub

    Private Sub OnUnionRow(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UnionOnAxes(sender, False, True)
    End Sub

    Private Sub OnUnionBoth(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UnionOnAxes(sender, True, True)
    End Sub

    ''' <summary>
    ''' The menu's tag is the compared result, whose hierarchies on the chosen axes equal the current
    ''' panel's (CheckUnionMenus). Each chosen axis becomes the Union of the two results' axis sets,
    ''' defined as named sets (PrepareWithSet, "S1-" for the compared and "S2-" for the current
    ''' result); the other axis, the cube and the WHERE clause come from the compared result.
    ''' </summary>
    Private Sub UnionOnAxes(ByVal sender As System.Object, ByVal MyOnColumns As Boolean, ByVal MyOnRows As Boolean)
        ' Every Exit Try leaves this empty and the Catch clears it, so the check before opening
        ' the window is the only gate.
        Dim _newMdx As String = ""
        Try
            If sender Is Nothing OrElse Not TypeOf sender Is ToolStripMenuItem Then Exit Sub
            Dim _menuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            If _menuItem.Tag Is Nothing OrElse Not TypeOf _menuItem.Tag Is QueryTableResult Then Exit Sub
            If CurrentPanelSource Is Nothing Then Exit Sub
            Dim _cloneTable As QueryTableResult = CType(_menuItem.Tag, QueryTableResult)
            ' A current panel whose sources are not these exact types makes the cast throw, and
            ' the Catch turns that into a silent no-op.
            Dim _table As QueryTableResult = CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource). _
                             CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
            If _table Is Nothing Then Exit Sub

            Dim _withMdx As String = ""
            ' The compared result's definitions come first, and both results' definitions are
            ' kept, so the set names chosen below are checked against everything either query
            ' defines.
            If _cloneTable.WithClause <> "" Then _withMdx &= _cloneTable.WithClause
            If _table.WithClause <> "" Then _withMdx &= _table.WithClause

            Dim _axes As String = ""
            Dim _axis As Integer
            ' At most two axes are emitted, counted on the compared result. On a one-axis result,
            ' a row union only copies axis 0 unchanged.
            For _axis = 0 To System.Math.Min(_cloneTable.QueryAxisObjects.Count, 2) - 1
                ' For a column union on two axes, the tokens read "Union|(|<S1 extract>|,|<S2
                ' extract>|)|ON AXIS(0)|,|<compared row clause>|ON AXIS(1)|", with NON EMPTY added
                ' in front of Union when either result has it on that axis.
                If _axis > 0 Then _axes &= ",|"
                Dim _united As Boolean = (_axis = 0 AndAlso MyOnColumns) OrElse (_axis = 1 AndAlso MyOnRows)
                If Not _united Then
                    _axes &= _cloneTable.QueryAxisObjects(_axis).AxisClause & "|"
                Else
                    ' If the current result lacks the axis being united, the whole command is
                    ' abandoned instead of falling back to a copy.
                    If _table.QueryAxisObjects.Count <= _axis Then Exit Try
                    Dim _labels As New CPStrings
                    If _axis = 0 Then
                        ' These labels come only from the compared result. The first label names
                        ' both sets, and the full list is the Extract target on both sides.
                        _cloneTable.ExtractColumnDimensions(_labels, True)
                    Else
                        _cloneTable.ExtractRowDimensions(_labels, True)
                    End If
                    If _labels.Count <= 0 Then Exit Try

                    Dim _leftSet As String = "", _leftExpression As String = ""
                    Dim _rightSet As String = "", _rightExpression As String = ""
                    PrepareWithSet(_cloneTable, _withMdx, _cloneTable.QueryAxisObjects(_axis), _labels(0), _leftSet, _leftExpression, "S1-")
                    _withMdx &= _leftExpression
                    ' _withMdx already holds the S1 definition here, so the name check for the S2
                    ' set sees every set defined so far.
                    PrepareWithSet(_table, _withMdx, _table.QueryAxisObjects(_axis), _labels(0), _rightSet, _rightExpression, "S2-")
                    _withMdx &= _rightExpression

                    ' NON EMPTY is kept on the axis if either result had it there.
                    If (_axis = 0 AndAlso (_cloneTable.IsNonEmptyDefinedOnColumn OrElse _table.IsNonEmptyDefinedOnColumn)) OrElse _
                       (_axis = 1 AndAlso (_cloneTable.IsNonEmptyDefinedOnRow OrElse _table.IsNonEmptyDefinedOnRow)) Then
                        _axes &= "NON EMPTY|"
                    End If
                    _axes &= "Union|(|"
                    _axes &= GetExtractSetString(_leftSet, _labels)
                    _axes &= ",|"
                    _axes &= GetExtractSetString(_rightSet, _labels)
                    _axes &= ")|"
                    Dim _dimProperties As String = _cloneTable.QueryAxisObjects(_axis).DimensionPropertiesString(True) & _
                                                   _table.QueryAxisObjects(_axis).DimensionPropertiesString(True)
                    If _dimProperties <> "" Then _axes &= GetDimensionPropertyClause(_dimProperties, _labels)
                End If
                _axes &= "ON AXIS(" & _axis.ToString & ")|"
            Next
            If _axes = "" Then Exit Try

            ' The compared result's GetWithMdx wraps the combined definitions, and its cube and
            ' WHERE clause are the ones that follow.
            If _withMdx <> "" Then _newMdx = _cloneTable.GetWithMdx(_withMdx)
            _newMdx &= "SELECT|" & _axes
            _newMdx &= "FROM|"
            _newMdx &= _cloneTable.CubeName & "|"
            If _cloneTable.WhereClause <> "" Then
                _newMdx &= "WHERE|" & _cloneTable.WhereClause
            End If
            _newMdx = CommonRoutines.OptimizeMdxCommand(_newMdx)
        Catch ex As System.Exception
            _newMdx = ""
        End Try
        If _newMdx = "" Then Exit Sub
        CreateNewWindowByControlKey(GetSolution(), _newMdx, False)
    End Sub

End Class
End Namespace
