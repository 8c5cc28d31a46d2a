' Builds and opens a new MDX query that compares two query results on one row or column dimension:
' the result stored on the clicked menu item's owner, and the result shown in the current panel.
' Each handler checks the clicked ToolStripMenuItem, reads the hierarchy or dimension unique name
' from its Tag, and collects that dimension's members from both results. It turns them into a
' difference or intersection set. The set then replaces that dimension's slot in a CrossJoin chain
' over the compared axis, while the other axis, cube and WHERE clause come from the owner's
' result. The pipe-delimited text goes through CommonRoutines.OptimizeMdxCommand, and a non-empty
' result is opened with CreateNewWindowByControlKey.
#Region " Namespaces "

Imports System.Windows.Forms

Imports GarroTix.CubePlayer.Viewer.ToolbarMenu

Imports GarroTix.Controls.MSOlap80.InteropAdomd

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Shared
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.Strings

Imports GarroTix.Common.Licensing
Imports GarroTix.Orion.Controls.DataDockingManager

Imports GarroTix.Utility.Documents
Imports GarroTix.Controls

Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Utility.Common
Imports GarroTix.Controls.MSOlap80.InteropAdomd.FlexGridControl
Imports GarroTix.CubePlayer.Viewer.FlexGridCaption


#End Region  ' Namespaces

Namespace GarroTix.CubePlayer.Viewer


    Partial Public Class FormQueryDashboardSource
        Inherits Global.GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
        Implements ISavableDocument

#Region " Events "

        ''' <summary>
        ''' Compares the owner item's result with the current panel's result on the chosen row
        ''' dimension. It then opens a query for the differing members (or, with MyIntersect, the common
        ''' members) in a new window.
        ''' </summary>
        Private Sub CompareOnRow(ByVal sender As System.Object, _
             ByVal MyIntersect As Boolean)
            ' Stays empty on every early Exit Try path and is cleared on any exception, so the
            ' check after the Try block is the single gate deciding whether a window opens.
            Dim _newMdx As String = ""
            ' Collects the dimension property lists of both results' row axes, so properties
            ' requested by either query survive in the new one.
            Dim _dimProperties As String = ""
            Try
                'validate and get tag
                If sender Is Nothing Then Exit Sub
                ' Exact type comparison: a class derived from ToolStripMenuItem is rejected and
                ' the handler does nothing.
                If sender.GetType Is GetType(ToolStripMenuItem) = False Then Exit Sub

                Dim _menuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
                If _menuItem Is Nothing Then Exit Sub
                If _menuItem.Tag Is Nothing Then Exit Sub
                If _menuItem.OwnerItem Is Nothing Then Exit Sub
                If _menuItem.OwnerItem.Tag Is Nothing Then Exit Sub
                ' The owner's Tag must be exactly a QueryTableResult; it is the result being
                ' compared against the current panel.
                If _menuItem.OwnerItem.Tag.GetType Is _
                            GetType(QueryTableResult) = False Then Exit Sub

                Dim _uniqueName As String = ""
                Dim _switchTrue As Boolean = True
                ' Select Case True runs the first Case whose expression is True, so the Tag type
                ' picks which UniqueName is read; any other Tag type leaves the name empty.
                Select Case _switchTrue
                    Case _menuItem.Tag.GetType Is GetType(Heirarchy)
                        _uniqueName = CType(_menuItem.Tag, Heirarchy).UniqueName
                    Case _menuItem.Tag.GetType Is GetType(Dimension)
                        _uniqueName = CType(_menuItem.Tag, Dimension).UniqueName
                End Select
                If _uniqueName = "" Then
                    Exit Try
                End If

                ' The current panel source is cast through CubePlayerMultiResultsDataSource to
                ' CubePlayerTableSource; a panel with no result yet makes the handler quit without
                ' building anything.
                If CType(CType(CurrentPanelSource, _
                                      CubePlayerMultiResultsDataSource). _
                                      CubePlayerResultsTableSource, _
                                       CubePlayerTableSource). _
                                       QueryTableResult Is Nothing Then
                    Exit Try
                End If

                ' Called the clone here: it is the owner menu's result and drives the query shape,
                ' since axis 0, the row layout, the cube and the WHERE clause are all taken from
                ' it.
                Dim _cloneTable As QueryTableResult = CType(_menuItem.OwnerItem.Tag, QueryTableResult)

                Dim _table As QueryTableResult = CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource). _
                                 CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                Dim _colLabels As New CPStrings
                ' Fills _colLabels with the unique names of the row dimensions in axis order; this
                ' order fixes where each CrossJoin operand goes below.
                _cloneTable.ExtractRowDimensions(_colLabels, True)
                If _colLabels.Count <= 0 Then Exit Try

                ' Members of the chosen dimension are read from both results; if either side has
                ' none, there is nothing to compare.
                Dim _leftMembers As CPStrings = _cloneTable.GetRowDimensionMembers(_uniqueName)
                Dim _rightMembers As CPStrings = _table.GetRowDimensionMembers(_uniqueName)

                If _leftMembers.Count <= 0 Then Exit Try
                If _rightMembers.Count <= 0 Then Exit Try

                ' GetIntersectSet keeps members common to both lists, and GetDifferenceSet builds
                ' the difference of the left (owner) and right (panel) lists; each returns set
                ' text, empty when there is no match.
                Dim _diffSet As String = If(MyIntersect, Me.GetIntersectSet(_leftMembers, _rightMembers), Me.GetDifferenceSet(_leftMembers, _rightMembers))
                ' An empty set shows a warning and leaves _newMdx empty, so no new window is
                ' created.
                If _diffSet = "" Then
                    MessageBox.Show(If(MyIntersect, "No Intersection", "No Difference"), "CubePlayer", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Try
                End If

                _newMdx = ""
                If _cloneTable.WithClause <> "" Then _newMdx &= _cloneTable.WithClause
                If _table.WithClause <> "" Then _newMdx &= _table.WithClause
                ' WITH clauses of both results are joined, owner first, and handed to GetWithMdx
                ' to form the WITH part that prefixes SELECT.
                If _newMdx <> "" Then _newMdx = _cloneTable.GetWithMdx(_newMdx)
                ' Each token is followed by "|" as a delimiter; the whole string is passed to
                ' OptimizeMdxCommand before use.
                _newMdx &= "SELECT|"
                ' Axis 0 (columns) is copied unchanged from the owner's result.
                If _cloneTable.QueryAxisObjects.Count > 0 Then
                    _newMdx &= _cloneTable.QueryAxisObjects(0).AxisClause & "|"
                    _newMdx &= "ON AXIS(0)|"
                End If
                ' The row axis is only rebuilt when both results have one to compare.
                If _cloneTable.QueryAxisObjects.Count > 1 AndAlso _
                    _table.QueryAxisObjects.Count > 1 Then
                    ' comma
                    _newMdx &= ",|"
                    ' NON EMPTY is kept when either result declared it on rows.
                    If _cloneTable.IsNonEmptyDefinedOnRow = True Then
                        _newMdx &= "NON EMPTY|"
                    ElseIf _table.IsNonEmptyDefinedOnRow = True Then
                        _newMdx &= "NON EMPTY|"
                    End If

                    ' The number of row dimensions decides the shape: one dimension is just the
                    ' braced set, two need one CrossJoin, more need nested CrossJoins.
                    Select Case _colLabels.Count
                        Case 1
                            _newMdx &= "{|"
                            _newMdx &= _diffSet & "|"
                            _newMdx &= "}|"
                        Case 2
                            'cross join
                            _newMdx &= "CrossJoin|"
                            _newMdx &= "(|"

                            ' Finds the position of the compared dimension among the row
                            ' dimensions; the set goes on that side of the CrossJoin and the other
                            ' side is extracted from the owner's row axis.
                            Dim i As Integer
                            For i = 0 To _colLabels.Count - 1
                                If _colLabels(i).Equals(_uniqueName) Then Exit For
                            Next
                            ' With labels [A, B]: comparing A gives i = 0 and CrossJoin({set},
                            ' extract B); comparing B gives i = 1 and CrossJoin(extract A, {set}).
                            If i = 0 Then
                                _newMdx &= "{|"
                                _newMdx &= _diffSet & "|"
                                _newMdx &= "}|"
                                _newMdx &= ",|"
                                _newMdx &= Me.GetExtractString(_cloneTable.QueryAxisObjects(1), _colLabels(_colLabels.Count - 1))
                            Else
                                _newMdx &= Me.GetExtractString(_cloneTable.QueryAxisObjects(1), _colLabels(0))
                                _newMdx &= ",|"
                                _newMdx &= "{|"
                                _newMdx &= _diffSet & "|"
                                _newMdx &= "}|"
                            End If
                            _newMdx &= ")|"
                        Case Is > 2
                            'multiple cross joins
                            Dim i As Integer
                            ' Same search as the two-dimension case; i is the compared dimension's
                            ' index in _colLabels.
                            For i = 0 To _colLabels.Count - 1
                                If _colLabels(i).Equals(_uniqueName) Then Exit For
                            Next

                            Dim result As String = ""
                            Dim r As Integer

                            _switchTrue = True 'initialize
                            ' The first true Case wins, so i = 0 is handled before the
                            ' last-position test and everything else falls to the nested chain.
                            Select Case _switchTrue
                                Case i = 0
                                    _newMdx &= "CrossJoin|"
                                    _newMdx &= "(|"

                                    _newMdx &= "{|"
                                    _newMdx &= _diffSet & "|"
                                    _newMdx &= "}|"
                                    _newMdx &= ",|"
                                    ' Compared dimension first: the remaining labels are joined
                                    ' with commas into one list and extracted together as the
                                    ' second CrossJoin operand, e.g. [A,B,C] on A gives
                                    ' CrossJoin({set}, extract "B,C").
                                    For r = 1 To _colLabels.Count - 1
                                        If result <> "" Then result &= ","
                                        result &= _colLabels(r)
                                    Next
                                    _newMdx &= Me.GetExtractString(_cloneTable.QueryAxisObjects(1), result)
                                    _newMdx &= ")|"
                                ' Compared dimension last: all preceding labels are joined and
                                ' extracted as the first operand, and the set goes second.
                                Case i = _colLabels.Count - 1
                                    _newMdx &= "CrossJoin|"
                                    _newMdx &= "(|"

                                    For r = 0 To _colLabels.Count - 2
                                        If result <> "" Then result &= ","
                                        result &= _colLabels(r)
                                    Next
                                    _newMdx &= Me.GetExtractString(_cloneTable.QueryAxisObjects(1), result)
                                    _newMdx &= ",|"
                                    _newMdx &= "{|"
                                    _newMdx &= _diffSet & "|"
                                    _newMdx &= "}|"
                                    _newMdx &= ")|"

                                Case Else
                                    ' Compared dimension in the middle: inner pairs the first two
                                    ' dimensions, putting the set in slot 1 when i = 1; each later
                                    ' dimension wraps the chain in one more CrossJoin.
                                    Dim inner As String = ""
                                    inner &= "CrossJoin|"
                                    inner &= "(|"
                                    inner &= Me.GetExtractString(_cloneTable.QueryAxisObjects(1), _colLabels(0))
                                    inner &= ",|"
                                    Select Case i
                                        Case 1
                                            inner &= "{|"
                                            inner &= _diffSet & "|"
                                            inner &= "}|"
                                        Case Else
                                            inner &= Me.GetExtractString(_cloneTable.QueryAxisObjects(1), _colLabels(1))
                                    End Select
                                    inner &= ")|"
                                    ' One opening CrossJoin( is written per dimension after the
                                    ' second, so the nesting depth matches the closing ")|" added
                                    ' in the loop below.
                                    For r = 2 To _colLabels.Count - 1
                                        _newMdx &= "CrossJoin|"
                                        _newMdx &= "(|"
                                    Next
                                    _newMdx &= inner
                                    ' Example with [A,B,C,D] and C compared (i = 2): the result is
                                    ' CrossJoin(CrossJoin(CrossJoin(A,B),{set}),D), with A, B and
                                    ' D extracted from the owner's row axis.
                                    For r = 2 To _colLabels.Count - 1
                                        Dim curLabel As String = _colLabels(r)
                                        _newMdx &= ",|"
                                        ' The compared dimension gets the braced set; every other
                                        ' label is extracted from the owner's row axis.
                                        Select Case curLabel.Equals(_uniqueName)
                                            Case True
                                                _newMdx &= "{|"
                                                _newMdx &= _diffSet & "|"
                                                _newMdx &= "}|"
                                            Case False
                                                _newMdx &= Me.GetExtractString(_cloneTable.QueryAxisObjects(1), curLabel)
                                        End Select
                                        _newMdx &= ")|"
                                    Next
                            End Select

                    End Select
                    ' Both results' row-axis property strings are concatenated;
                    ' GetDimensionPropertyClause builds the properties clause from them and the
                    ' row labels.
                    _dimProperties &= _cloneTable.QueryAxisObjects(1).DimensionPropertiesString(True)
                    _dimProperties &= _table.QueryAxisObjects(1).DimensionPropertiesString(True)
                    If _dimProperties <> "" Then
                        If _colLabels.Count > 0 Then _newMdx &= Me.GetDimensionPropertyClause(_dimProperties, _colLabels)
                    End If
                    ' The cube name and the WHERE slicer are taken from the owner's result only;
                    ' the panel result adds no slicer.
                    _newMdx &= "ON AXIS(1)|"
                    _newMdx &= "FROM|"
                    _newMdx &= _cloneTable.CubeName & "|"
                    If _cloneTable.WhereClause <> "" Then
                        _newMdx &= "WHERE|" & _cloneTable.WhereClause
                    End If
                    ' The optimized text is what the new window receives.
                    _newMdx = CommonRoutines.OptimizeMdxCommand(_newMdx)
                End If
            Catch ex As System.Exception
                ' Any exception while reading the results or building the text clears the command
                ' so the handler ends silently.
                _newMdx = ""
            End Try
            If _newMdx = "" Then Exit Sub
            ' The new window is created under the current solution from the built MDX.
            Dim _solution As Solution = GetSolution()
            CreateNewWindowByControlKey(_solution, _newMdx, False)
        End Sub

        ''' <summary>
        ''' Column counterpart of CompareOnRow: axis 0 is rebuilt around the difference set and
        ''' axis 1 is copied from the compared result.
        ''' </summary>
        Private Sub CompareOnColumn(ByVal sender As System.Object, _
             ByVal MyIntersect As Boolean)
            ' Mirrors the row handler, but the compared dimension lives on axis 0, so the set is
            ' built into the column axis and axis 1 is copied.
            Dim _newMdx As String = ""
            Dim _dimProperties As String = ""
            Try
                'validate and get tag
                If sender Is Nothing Then Exit Sub
                ' Same exact-type checks as the row handler; Exit Sub paths leave before anything
                ' is built.
                If sender.GetType Is GetType(ToolStripMenuItem) = False Then Exit Sub

                Dim _menuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
                If _menuItem Is Nothing Then Exit Sub
                If _menuItem.Tag Is Nothing Then Exit Sub
                If _menuItem.OwnerItem Is Nothing Then Exit Sub
                If _menuItem.OwnerItem.Tag Is Nothing Then Exit Sub
                If _menuItem.OwnerItem.Tag.GetType Is _
                            GetType(QueryTableResult) = False Then Exit Sub

                Dim _uniqueName As String = ""
                Dim _switchTrue As Boolean = True
                Select Case _switchTrue
                    Case _menuItem.Tag.GetType Is GetType(Heirarchy)
                        _uniqueName = CType(_menuItem.Tag, Heirarchy).UniqueName
                    Case _menuItem.Tag.GetType Is GetType(Dimension)
                        _uniqueName = CType(_menuItem.Tag, Dimension).UniqueName
                End Select
                If _uniqueName = "" Then
                    Exit Try
                End If

                ' Quits without building anything when the current panel has no result to compare.
                If CType(CType(CurrentPanelSource, _
                                      CubePlayerMultiResultsDataSource). _
                                      CubePlayerResultsTableSource, _
                                       CubePlayerTableSource). _
                                       QueryTableResult Is Nothing Then
                    Exit Try
                End If

                Dim _cloneTable As QueryTableResult = CType(_menuItem.OwnerItem.Tag, QueryTableResult)

                Dim _table As QueryTableResult = CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource). _
                                 CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                Dim _colLabels As New CPStrings
                ' Column dimensions of the owner's result, in axis order, decide the CrossJoin
                ' layout of axis 0.
                _cloneTable.ExtractColumnDimensions(_colLabels, True)
                If _colLabels.Count <= 0 Then Exit Try

                ' Members of the chosen dimension on the column axis of each result; both lists
                ' must be non-empty.
                Dim _leftMembers As CPStrings = _cloneTable.GetColumnDimensionMembers(_uniqueName)
                Dim _rightMembers As CPStrings = _table.GetColumnDimensionMembers(_uniqueName)

                If _leftMembers.Count <= 0 Then Exit Try
                If _rightMembers.Count <= 0 Then Exit Try

                ' Same set choice as on rows: intersection when MyIntersect is True, otherwise the
                ' difference of owner and panel members.
                Dim _diffSet As String = If(MyIntersect, Me.GetIntersectSet(_leftMembers, _rightMembers), Me.GetDifferenceSet(_leftMembers, _rightMembers))
                If _diffSet = "" Then
                    MessageBox.Show(If(MyIntersect, "No Intersection", "No Difference"), "CubePlayer", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Try
                End If

                _newMdx = ""
                If _cloneTable.WithClause <> "" Then _newMdx &= _cloneTable.WithClause
                If _table.WithClause <> "" Then _newMdx &= _table.WithClause
                If _newMdx <> "" Then _newMdx = _cloneTable.GetWithMdx(_newMdx)
                _newMdx &= "SELECT|"
                ' Axis 0 is rebuilt only when both results have a column axis; otherwise SELECT is
                ' followed directly by the copied row axis or FROM.
                If _cloneTable.QueryAxisObjects.Count > 0 AndAlso _
                    _table.QueryAxisObjects.Count > 0 Then
                    ' NON EMPTY is kept when either result declared it on columns.
                    If _cloneTable.IsNonEmptyDefinedOnColumn = True Then
                        _newMdx &= "NON EMPTY|"
                    ElseIf _table.IsNonEmptyDefinedOnColumn = True Then
                        _newMdx &= "NON EMPTY|"
                    End If

                    ' Same one, two or many dimension layouts as CompareOnRow, using the owner's
                    ' axis 0 for every extracted operand.
                    Select Case _colLabels.Count
                        Case 1
                            _newMdx &= "{|"
                            _newMdx &= _diffSet & "|"
                            _newMdx &= "}|"
                        Case 2
                            'cross join
                            _newMdx &= "CrossJoin|"
                            _newMdx &= "(|"

                            Dim i As Integer
                            For i = 0 To _colLabels.Count - 1
                                If _colLabels(i).Equals(_uniqueName) Then Exit For
                            Next
                            If i = 0 Then
                                _newMdx &= "{|"
                                _newMdx &= _diffSet & "|"
                                _newMdx &= "}|"
                                _newMdx &= ",|"
                                ' Two dimensions with the compared one first: the set leads and
                                ' the last label is extracted as the second operand.
                                _newMdx &= Me.GetExtractString(_cloneTable.QueryAxisObjects(0), _colLabels(_colLabels.Count - 1))
                            Else
                                _newMdx &= Me.GetExtractString(_cloneTable.QueryAxisObjects(0), _colLabels(0))
                                _newMdx &= ",|"
                                _newMdx &= "{|"
                                _newMdx &= _diffSet & "|"
                                _newMdx &= "}|"
                            End If
                            _newMdx &= ")|"
                        Case Is > 2
                            'multiple cross joins
                            Dim i As Integer
                            ' Index of the compared dimension among the column dimensions, used to
                            ' choose the CrossJoin layout.
                            For i = 0 To _colLabels.Count - 1
                                If _colLabels(i).Equals(_uniqueName) Then Exit For
                            Next

                            Dim result As String = ""
                            Dim r As Integer

                            _switchTrue = True 'initialize
                            ' First true Case wins: first position, then last position, then the
                            ' nested chain.
                            Select Case _switchTrue
                                Case i = 0
                                    _newMdx &= "CrossJoin|"
                                    _newMdx &= "(|"

                                    _newMdx &= "{|"
                                    _newMdx &= _diffSet & "|"
                                    _newMdx &= "}|"
                                    _newMdx &= ",|"
                                    For r = 1 To _colLabels.Count - 1
                                        If result <> "" Then result &= ","
                                        result &= _colLabels(r)
                                    Next
                                    ' The comma-joined list of the remaining column labels is
                                    ' extracted as one operand after the set.
                                    _newMdx &= Me.GetExtractString(_cloneTable.QueryAxisObjects(0), result)
                                    _newMdx &= ")|"
                                Case i = _colLabels.Count - 1
                                    _newMdx &= "CrossJoin|"
                                    _newMdx &= "(|"

                                    For r = 0 To _colLabels.Count - 2
                                        If result <> "" Then result &= ","
                                        result &= _colLabels(r)
                                    Next
                                    ' All column labels before the last are joined and extracted
                                    ' as the first operand, and the set closes the CrossJoin.
                                    _newMdx &= Me.GetExtractString(_cloneTable.QueryAxisObjects(0), result)
                                    _newMdx &= ",|"
                                    _newMdx &= "{|"
                                    _newMdx &= _diffSet & "|"
                                    _newMdx &= "}|"
                                    _newMdx &= ")|"

                                Case Else
                                    Dim inner As String = ""
                                    inner &= "CrossJoin|"
                                    inner &= "(|"
                                    inner &= Me.GetExtractString(_cloneTable.QueryAxisObjects(0), _colLabels(0))
                                    inner &= ",|"
                                    Select Case i
                                        Case 1
                                            inner &= "{|"
                                            inner &= _diffSet & "|"
                                            inner &= "}|"
                                        Case Else
                                            inner &= Me.GetExtractString(_cloneTable.QueryAxisObjects(0), _colLabels(1))
                                    End Select
                                    inner &= ")|"
                                    ' Opens one CrossJoin per dimension beyond the second, matched
                                    ' by one closing parenthesis per dimension in the loop below.
                                    For r = 2 To _colLabels.Count - 1
                                        _newMdx &= "CrossJoin|"
                                        _newMdx &= "(|"
                                    Next
                                    _newMdx &= inner
                                    For r = 2 To _colLabels.Count - 1
                                        Dim curLabel As String = _colLabels(r)
                                        _newMdx &= ",|"
                                        Select Case curLabel.Equals(_uniqueName)
                                            Case True
                                                _newMdx &= "{|"
                                                _newMdx &= _diffSet & "|"
                                                _newMdx &= "}|"
                                            Case False
                                                _newMdx &= Me.GetExtractString(_cloneTable.QueryAxisObjects(0), curLabel)
                                        End Select
                                        _newMdx &= ")|"
                                    Next
                            End Select
                    End Select
                    ' Property strings from both results' column axes are merged into one
                    ' properties clause for axis 0.
                    _dimProperties &= _cloneTable.QueryAxisObjects(0).DimensionPropertiesString(True)
                    _dimProperties &= _table.QueryAxisObjects(0).DimensionPropertiesString(True)
                    If _dimProperties <> "" Then
                        If _colLabels.Count > 0 Then _newMdx &= Me.GetDimensionPropertyClause(_dimProperties, _colLabels)
                    End If
                    ' Closes the rebuilt column axis; a comma is written before axis 1 only when
                    ' the owner's result has a row axis.
                    _newMdx &= "ON AXIS(0)|"
                End If
                'comma
                If _cloneTable.QueryAxisObjects.Count > 1 Then
                    ' The row axis clause is copied unchanged from the owner's result.
                    _newMdx &= ",|"
                    _newMdx &= _cloneTable.QueryAxisObjects(1).AxisClause & "|"
                    _newMdx &= "ON AXIS(1)|"
                End If
                _newMdx &= "FROM|"
                _newMdx &= _cloneTable.CubeName & "|"
                If _cloneTable.WhereClause <> "" Then
                    _newMdx &= "WHERE|" & _cloneTable.WhereClause
                End If
                ' Unlike the row handler, the optimize call runs whenever the build got this far,
                ' whether or not axis 0 was rebuilt.
                _newMdx = CommonRoutines.OptimizeMdxCommand(_newMdx)
            Catch ex As System.Exception
                ' An exception discards the partly built command, so no window is opened.
                _newMdx = ""
            End Try
            ' Opens the result in a new window under the current solution, as in CompareOnRow.
            If _newMdx = "" Then Exit Sub
            Dim _solution As Solution = GetSolution()
            CreateNewWindowByControlKey(_solution, _newMdx, False)
        End Sub

#End Region  ' Events

    End Class

End Namespace
