' Turns the isolate-max-exception menu command on the query grid into an MDX query and publishes
' it through OnPropertyChanged as ExceptionMdx. The handler reads the grid row or column stored on
' the class, and the menu item's Tag, which decides the measure. It swaps Axis(0) and Axis(1) in
' QueryTableResult's WITH clause while building the query, and restores the clause in a Finally
' block. The Check functions look through QueryTableResult.QueryWithMembers or the WITH clause,
' show a message box, and return True when the caller should stop.
Imports C1.Win.C1FlexGrid
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Windows.Forms

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements QueryContext.IQueryGridSyle
#Region " Variables "
#End Region
#Region " Public Properties "
#End Region
#Region " Methods "
#Region " Controls Event Handlers "
    ''' <summary>
    ''' Only a ToolStripMenuItem whose Tag is set can start a run. The Tag must be a
    ''' QueryTableParserMember, an ADOMD Member or a QueryMeasure, or no MDX is built.
    ''' </summary>
    Private Sub OnIsolateMaxException(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim CellMembers As QueryContext.QueryAdomdCellMembers = Nothing
        Dim TableParserMembers As QueryContext.QueryTableParserMembers = Nothing
        Dim mvarMouseColumn As Integer
        Dim mvarMouseRow As Integer
        Dim myMDX As String = ""

        Dim AxisName As String
        Dim myWithClause As String = Nothing
        If sender Is Nothing Then Exit Sub
        ' This compares exact types, so a class derived from ToolStripMenuItem is turned away.
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim mySender As System.Windows.Forms.ToolStripMenuItem = sender
        If mySender Is Nothing Then Exit Sub
        If mySender.Tag Is Nothing Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        Try
        ' Cleared on every run so a measure from an earlier run is not kept when this Tag matches
        ' nothing in QueryMeasures.
        mvarExceptionMeasure = Nothing
        ' Copies the mouse cell position held on the class; the code below reads only one of the
        ' two, depending on the measures axis.
        mvarMouseColumn = Me.mvarMouseCol
        mvarMouseRow = Me.mvarMouseRow
        AxisName = "COL"
        ' When MeasuresAxisPosition is 1, the row under the mouse supplies the member context and
        ' AxisName becomes ROW; otherwise the column does and AxisName stays COL.
        If Me.QueryTableResult.MeasuresAxisPosition = 1 Then
            AxisName = "ROW"
            ' ShowAll fills TableParserMembers with full members, and other modes fill CellMembers
            ' with fast drill-down elements. Exactly one of the two is set; both go to
            ' GetExceptionMdx.
            If (Me.DisplayMode = DisplayModeEnum.ShowAll) Then
                TableParserMembers = Me.QueryTableResult.GetFullMembersRow(Me.GridQueryControl, mvarMouseRow)
            Else
                CellMembers = Me.QueryTableResult.GetFastDrillDownRowElements(Me.GridQueryControl, mvarMouseRow)
            End If
        Else
            If (Me.DisplayMode = DisplayModeEnum.ShowAll) Then
                TableParserMembers = Me.QueryTableResult.GetFullMembersCol(Me.GridQueryControl, mvarMouseColumn)
            Else
                CellMembers = Me.QueryTableResult.GetFastDrillDownColumnElements(Me.GridQueryControl, mvarMouseColumn)
            End If
        End If
        ' Without a defined exception nothing is built, myWithClause stays Nothing, and the
        ' Finally block leaves the WITH clause untouched.
        If Me.QueryTableResult.IsExceptionDefined Then
            If ((Not Me.QueryTableResult.QueryMeasures Is Nothing) AndAlso (Me.QueryTableResult.QueryMeasures.Count > 0)) Then
                ' The Tag's unique name, or the QueryMeasure itself, selects mvarExceptionMeasure.
                ' A name not in QueryMeasures leaves it Nothing.
                If mySender.Tag.GetType Is GetType(QueryContext.QueryTableParserMember) Then
                    Dim MyQTPM As QueryContext.QueryTableParserMember = mySender.Tag
                    If Not Me.QueryTableResult.QueryMeasures(MyQTPM.UniqueName) Is Nothing Then
                        mvarExceptionMeasure = Me.QueryTableResult.QueryMeasures(MyQTPM.UniqueName)
                    End If
                ElseIf mySender.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                    Dim MyMem As Microsoft.AnalysisServices.AdomdClient.Member = mySender.Tag
                    If Not Me.QueryTableResult.QueryMeasures(MyMem.UniqueName) Is Nothing Then
                        mvarExceptionMeasure = Me.QueryTableResult.QueryMeasures(MyMem.UniqueName)
                    End If
                ElseIf mySender.Tag.GetType Is GetType(QueryContext.QueryMeasure) Then
                    mvarExceptionMeasure = mySender.Tag
                End If
            End If
            ' Each run swaps the axis references in the stored WITH clause, and the original is
            ' put back when the run ends. The swap happens before either query builder below
            ' reads the clause.
            myWithClause = Me.QueryTableResult.WithClause
            ' WithClauseCotrrection also writes the swapped text into WithClause itself. For an
            ' empty clause it returns "", which is assigned here.
            Me.QueryTableResult.WithClause = WithClauseCotrrection()
            If mySender.Tag.GetType Is GetType(QueryContext.QueryTableParserMember) Then
                Dim MyQTPM As QueryContext.QueryTableParserMember = mySender.Tag
                ' An Exit Sub inside Try still runs Finally, so the cursor and the WITH clause are
                ' restored, but myMDX stays "" and nothing is published.
                If Me.MeasureMap(MyQTPM.UniqueName) Is Nothing Then Exit Sub
                ' When MeasureMap lists more than one entry for the name, a difference-set WITH
                ' member blocks the run, and GetExceptionMax is used without the cell context.
                ' With one entry, GetExceptionMdx gets the axis and the members under the mouse.
                If (Not Me.MeasureMap(MyQTPM.UniqueName) Is Nothing) AndAlso (Me.MeasureMap(MyQTPM.UniqueName).Count > 1) Then
                    If CheckSelectedMeasureName(MyQTPM.UniqueName) Then
                        Exit Sub
                    End If
                    myMDX = Me.QueryTableResult.GetExceptionMax(MyQTPM.UniqueName, "MAX", 1, False)
                Else
                    myMDX = Me.QueryTableResult.GetExceptionMdx(MyQTPM.UniqueName, "MAX", 1, True, AxisName, CellMembers, TableParserMembers)
                End If
                ' Every built query passes through OptimizeMdxCommand before it is published.
                myMDX = OptimizeMdxCommand(myMDX)
            ElseIf mySender.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                Dim MyMem As Microsoft.AnalysisServices.AdomdClient.Member = mySender.Tag
                If Me.MeasureMap(MyMem.UniqueName) Is Nothing Then Exit Sub
                If (Not Me.MeasureMap(MyMem.UniqueName) Is Nothing) AndAlso (Me.MeasureMap(MyMem.UniqueName).Count > 1) Then
                    If CheckSelectedMeasureName(MyMem.UniqueName) Then
                        Exit Sub
                    End If
                    myMDX = Me.QueryTableResult.GetExceptionMax(MyMem.UniqueName, "MAX", 1, False)
                Else
                    myMDX = Me.QueryTableResult.GetExceptionMdx(MyMem.UniqueName, "MAX", 1, True, AxisName, CellMembers, TableParserMembers)
                End If
                myMDX = OptimizeMdxCommand(myMDX)
            ElseIf mySender.Tag.GetType Is GetType(QueryContext.QueryMeasure) Then
                ' For a QueryMeasure tag, the key is MeasureName rather than a unique name.
                If Me.MeasureMap(CType(mySender.Tag, QueryContext.QueryMeasure).MeasureName) Is Nothing Then Exit Sub
                If (Not Me.MeasureMap(CType(mySender.Tag, QueryContext.QueryMeasure).MeasureName) Is Nothing) AndAlso (Me.MeasureMap(CType(mySender.Tag, QueryContext.QueryMeasure).MeasureName).Count > 1) Then
                    If CheckSelectedMeasureName(CType(mySender.Tag, QueryContext.QueryMeasure).MeasureName) Then
                        Exit Sub
                    End If
                    ' The multi-entry case here uses GetExceptionMdx with a fixed COL axis and no
                    ' members, not GetExceptionMax.
                    myMDX = Me.QueryTableResult.GetExceptionMdx(CType(mySender.Tag, QueryContext.QueryMeasure).MeasureName, "MAX", 1, False, "COL", Nothing, Nothing)
                Else
                    myMDX = Me.QueryTableResult.GetExceptionMdx(CType(mySender.Tag, QueryContext.QueryMeasure).MeasureName, "MAX", 1, True, AxisName, CellMembers, TableParserMembers)
                End If
                myMDX = OptimizeMdxCommand(myMDX)
            End If
        End If
        Finally
        Me.Cursor = Cursors.Default
        ' The saved clause is put back only when it was read. A WITH clause that was Nothing at
        ' read time is not restored.
        If myWithClause IsNot Nothing Then Me.QueryTableResult.WithClause = myWithClause
        End Try
        ' This sits outside the Try, so an exception from the query builders propagates after
        ' Finally and nothing is published.
        If myMDX <> "" Then
            OnPropertyChanged(PropertyEnum.ExceptionMdx, myMDX)
        End If
    End Sub
    ''' <summary>
    ''' Swaps the axis numbers in the WITH clause by passing through temporary markers, so that a
    ''' swapped reference is not swapped back. For example, "Axis(0)+AXIS(1)" becomes
    ''' "Axis(1)+Axis(0)". Upper-case forms come out in mixed case. Spaced forms such as "Axis (0)"
    ''' and other casings stay as they are.
    ''' </summary>
    Private Function WithClauseCotrrection() As String
        Dim myString As String = ""
        If Me.QueryTableResult.WithClause <> "" Then
            myString = Me.QueryTableResult.WithClause
            ' The upper-case forms are replaced first, each by its own marker. The Replace calls
            ' compare case-sensitively by default, so "AXIS(0)" and "Axis(0)" need separate
            ' passes.
            myString = Replace(myString, "Axis(0)".ToUpper, "CP€€€€€€CP")
            myString = Replace(myString, "Axis(1)".ToUpper, "CP???!!!CP")
            myString = Replace(myString, "Axis(0)", "CP55€€€€€€1111CP")
            myString = Replace(myString, "Axis(1)", "CP55???!!!1111CP")
            myString = Replace(myString, "CP€€€€€€CP", "Axis(1)")
            myString = Replace(myString, "CP???!!!CP", "Axis(0)")
            myString = Replace(myString, "CP55€€€€€€1111CP", "Axis(1)")
            myString = Replace(myString, "CP55???!!!1111CP", "Axis(0)")
            Me.QueryTableResult.WithClause = myString
        End If
        Return myString
    End Function
    ''' <summary>
    ''' The message text is fixed; the QWM argument does not change it.
    ''' </summary>
    Private Sub RaiseHotSpotError(ByVal QWM As QueryContext.QueryWithMember)
        MessageBox.Show(My.Resources.CubePlayerLocalization.Z0019_SELECTED_MEASURE_1 + "." + vbCrLf + _
                        My.Resources.CubePlayerLocalization.Z0019_SELECTED_MEASURE_2 + "." + vbCrLf, "CubePlayer", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub
    ''' <summary>
    ''' Shows a fixed English warning; it is not localised like RaiseHotSpotError.
    ''' </summary>
    Private Sub RaiseHotSpotError_Others(ByVal QWM As QueryContext.QueryWithMember)
        MessageBox.Show("MDX command contains WITH element with reference to Axis(0) function." + vbCrLf + "Execution will end with error." + vbCrLf, "CubePlayer", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub
    ''' <summary>
    ''' Returns True after the warning if any WITH member's Expression mentions a CubePlayer column
    ''' or row difference set. The name passed in plays no part in the test. The cursor is reset
    ''' first because the handler set WaitCursor.
    ''' </summary>
    Private Function CheckSelectedMeasureName(ByVal myname As String) As Boolean
        Dim myret As Boolean = False
        If Me.QueryTableResult.QueryWithMembers.Count > 0 Then
            For Each w As QueryContext.QueryWithMember In Me.QueryTableResult.QueryWithMembers
                If w.Expression.Contains("[CubePlayerColumnDifferenceSet") Or _
                    w.Expression.Contains("[CubePlayerRowDifferenceSet") Then
                    Me.Cursor = Cursors.Default
                    RaiseHotSpotError(Nothing)
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same test as CheckSelectedMeasureName, but on each member's Name instead of its Expression,
    ''' and it passes the matching member to RaiseHotSpotError.
    ''' </summary>
    Private Function CheckSelectedMeasureName_All(ByVal myname As String) As Boolean
        Dim myret As Boolean = False
        If Me.QueryTableResult.QueryWithMembers.Count > 0 Then
            For Each w As QueryContext.QueryWithMember In Me.QueryTableResult.QueryWithMembers
                If (w.Name.Contains("[CubePlayerColumnDifferenceSet") Or _
                   w.Name.Contains("[CubePlayerRowDifferenceSet")) Then
                    Me.Cursor = Cursors.Default
                    RaiseHotSpotError(w)
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same Name-based difference-set test as CheckSelectedMeasureName_All.
    ''' </summary>
    Private Function CheckWithMembers_All_ForMeasures(ByVal myname As String) As Boolean
        Dim myret As Boolean = False
        If Me.QueryTableResult.QueryWithMembers.Count > 0 Then
            For Each w As QueryContext.QueryWithMember In Me.QueryTableResult.QueryWithMembers
                If (w.Name.Contains("[CubePlayerColumnDifferenceSet") Or _
                   w.Name.Contains("[CubePlayerRowDifferenceSet")) Then
                    Me.Cursor = Cursors.Default
                    RaiseHotSpotError(w)
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' For the first WITH member whose Expression holds one of the four listed spellings of
    ''' Axis(1), the user is asked whether to go on. Yes returns False (continue) without looking at
    ''' later members, and No returns True (stop). No match, or no members, returns False.
    ''' </summary>
    Private Function CheckWithMembers_ROW_OPERATION(ByVal myname As String) As Boolean
        Dim myret As Boolean = False
        If Me.QueryTableResult.QueryWithMembers.Count > 0 Then
            For Each w As QueryContext.QueryWithMember In Me.QueryTableResult.QueryWithMembers
                If (w.Expression.Contains("Axis(1)") Or _
                   w.Expression.Contains("Axis (1)") Or _
                   w.Expression.Contains("AXIS(1)") Or _
                   w.Expression.Contains("AXIS (1)")) Then
                    Me.Cursor = Cursors.Default
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0020_WITH_ELEMENTS_1 + ": Axis(1)." + vbCrLf + _
                                       My.Resources.CubePlayerLocalization.Z0020_WITH_ELEMENTS_2 + vbCrLf + _
                                       My.Resources.CubePlayerLocalization.Z0021_DO_YOU_WANT + "?", "CubePlayer", _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Mirrors the row check for Axis(0): Yes means continue and returns False, No returns True.
    ''' </summary>
    Private Function CheckWithMembers_COLUMN_OPERATION(ByVal myname As String) As Boolean
        Dim myret As Boolean = False
        If Me.QueryTableResult.QueryWithMembers.Count > 0 Then
            For Each w As QueryContext.QueryWithMember In Me.QueryTableResult.QueryWithMembers
                If (w.Expression.Contains("Axis(0)") Or _
                   w.Expression.Contains("Axis (0)") Or _
                   w.Expression.Contains("AXIS(0)") Or _
                   w.Expression.Contains("AXIS (0)")) Then
                    Me.Cursor = Cursors.Default
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0020_WITH_ELEMENTS_1 + ": Axis(0)." + vbCrLf + _
                                       My.Resources.CubePlayerLocalization.Z0020_WITH_ELEMENTS_2 + vbCrLf + _
                                       My.Resources.CubePlayerLocalization.Z0021_DO_YOU_WANT + "?", "CubePlayer", _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' The test reads the whole upper-cased WITH clause, not the loop member, so every pass gives
    ''' the same answer. The loop only requires at least one WITH member. It matches RANK followed
    ''' by "(", by a space and "(", or by a line break and "(". Yes returns False, and No returns
    ''' True.
    ''' </summary>
    Private Function CheckWithMembers_RANK(ByVal myname As String) As Boolean
        Dim myret As Boolean = False
        If Me.QueryTableResult.QueryWithMembers.Count > 0 Then
            For Each w As QueryContext.QueryWithMember In Me.QueryTableResult.QueryWithMembers
                If (Me.QueryTableResult.WithClause.ToUpper.Contains("RANK(") Or _
                   Me.QueryTableResult.WithClause.ToUpper.Contains("RANK (") Or _
                   Me.QueryTableResult.WithClause.ToUpper.Contains("RANK" + vbCrLf + "(")) Then
                    Me.Cursor = Cursors.Default
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0020_WITH_ELEMENTS_1 + ": Rank." + vbCrLf + _
                                       My.Resources.CubePlayerLocalization.Z0020_WITH_ELEMENTS_2 + vbCrLf + _
                                       My.Resources.CubePlayerLocalization.Z0021_DO_YOU_WANT + "?", "CubePlayer", _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
#End Region
#End Region
#Region " DropDownDownItem "
#End Region
#Region " Not Used Methods "
#End Region
End Class
End Namespace
