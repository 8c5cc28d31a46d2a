' Handles a menu command that builds up to three exception-isolation MDX strings (max, middle and
' low) for one measure and publishes them through OnPropertyChanged. The menu item's Tag
' identifies the measure. The handler first gathers the row or column members under the stored
' mouse position, choosing the axis that holds the measures. Three parallel blocks then resolve
' the measure from the Tag's type, ask QueryTableResult for a query, and pass it through
' CommonRoutines.OptimizeMdxCommand. The handler relies on class state: mvarMouseRow and
' mvarMouseCol must already hold the target cell, and MeasureMap must contain the measure, or
' nothing is published.
#Region "Imports directives"
Imports GarroTix.Strings
Imports GarroTix.GridExtensions
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.SOCP3
Imports GarroTix.CoreExpr
Imports GarroTix.Dialogs
Imports GarroTix.CP3
Imports GarroTix.SOCP3.Orion
'=================================================================================================
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines
Imports GarroTix.CoreExpr.Expressions
Imports GarroTix.SOCP3.Renderer
Imports GarroTix.SOCP3.Dialogs
Imports C1.Win.C1FlexGrid
Imports C1.C1Preview
Imports GarroTix.Controls.ControlBase
Imports GarroTixDockingManager
Imports GarroTix.Common.Tooltips
Imports System.ComponentModel.Composition
Imports GarroTix.Orion
Imports GarroTix.Connectors.ADOMD.Adomd.QueryIterator
Imports GarroTix.Connectors.ADOMD.Utils
Imports GarroTix.Common.Utils
Imports System.CodeDom
Imports GarroTix.SpreadsheetGears.Formulas
Imports GarroTix.Controls.QueryTableCommons
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.SpreadsheetGears.Script
Imports GarroTix.Setup
#End Region

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Click handler whose sender must be a ToolStripMenuItem. Its Tag is expected to be a
    ''' QueryTableParserMember, a Member or a QueryMeasure. Any other Tag type leaves all three
    ''' strings empty, so the handler ends without raising a property change.
    ''' </summary>
    Private Sub OnIsolateAllException(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim selRowMembers As QueryTableParserMembers
        Dim selMembers As QueryAdomdCellMembers
        ' Collects the non-empty query strings; its count decides between a single-level Isolate
        ' notification and IsolateAll.
        Dim selMeasures As New StringCollection
        ' An empty string means no query was produced for that level, and the checks after the Try
        ' block depend on this starting value.
        Dim sValueMinGlobal As String = ""
        Dim sValueMaxGlobal As String = ""
        Dim sValueMiddleGlobal As String = ""

        If sender Is Nothing Then
            Exit Sub
        End If
        ' This is an exact type comparison, so a class derived from ToolStripMenuItem is rejected
        ' as well.
        If (sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem)) = False Then
            Exit Sub
        End If
        Dim miSender As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If miSender Is Nothing Then
            Exit Sub
        End If
        ' The Tag carries the measure to isolate; without it there is nothing to do.
        If miSender.Tag Is Nothing Then
            Exit Sub
        End If
        ' Set before the Try, so the Finally restores it on every path, including each Exit Sub
        ' inside the Try.
        Cursor = Cursors.WaitCursor
        Try

        ' Cleared first so that a measure from an earlier invocation does not remain when this Tag
        ' resolves to no measure. It is not reset again when a later step exits early.
        mvarExceptionMeasure = Nothing

        ' Copied into locals from the fields that hold the grid position this command applies to.
        Dim mouseCol As Integer = mvarMouseCol
        Dim mouseRow As Integer = mvarMouseRow
        ' Axis name passed to GetExceptionMdx; it stays COL unless the measures sit on axis
        ' position 1.
        Dim sAxis As String = "COL"

        ' Measures on position 1 mean the qualifying members come from the row under the mouse;
        ' otherwise they come from the column. Only one of selRowMembers and selMembers is
        ' assigned, and the other stays Nothing when passed to GetExceptionMdx.
        If (QueryTableResult.MeasuresAxisPosition = 1) Then
            sAxis = "ROW"
            ' Full display mode reads the full member list; any other mode reads the fast
            ' drill-down elements.
            If (DisplayMode = DisplayModeEnum.Full) Then
                selRowMembers = QueryTableResult.GetFullMembersRow(GridQueryControl, mouseRow)
            Else
                selMembers = QueryTableResult.GetFastDrillDownRowElements(GridQueryControl, mouseRow)
            End If
        Else
            If (DisplayMode = DisplayModeEnum.Full) Then
                selRowMembers = QueryTableResult.GetFullMembersCol(GridQueryControl, mouseCol)
            Else
                selMembers = QueryTableResult.GetFastDrillDownColumnElements(GridQueryControl, mouseCol)
            End If
        End If

        ' Without a defined exception none of the query blocks run. All three strings stay empty,
        ' and the handler exits after the Finally.
        If QueryTableResult.IsExceptionDefined Then
            If (QueryTableResult.QueryMeasures IsNot Nothing) AndAlso (QueryTableResult.QueryMeasures.Count > 0) Then
                ' The Tag is dispatched by exact type in the order QueryTableParserMember, Member,
                ' QueryMeasure, and the same dispatch is repeated in each of the three blocks
                ' below.
                Select Case (miSender.Tag.GetType Is GetType(QueryTableParserMember))
                    Case True
                        Dim qtpm As QueryTableParserMember = CType(miSender.Tag, QueryTableParserMember)
                        ' Looked up by unique name; mvarExceptionMeasure is assigned only when
                        ' QueryMeasures returns an entry for it.
                        If (QueryTableResult.QueryMeasures(qtpm.UniqueName) IsNot Nothing) Then
                            mvarExceptionMeasure = QueryTableResult.QueryMeasures(qtpm.UniqueName)
                        End If
                    Case Else
                        Select Case (miSender.Tag.GetType Is GetType(Member))
                            Case True
                                Dim tuple As Member = CType(miSender.Tag, Member)
                                If (QueryTableResult.QueryMeasures(tuple.UniqueName) IsNot Nothing) Then
                                    mvarExceptionMeasure = QueryTableResult.QueryMeasures(CStr(tuple.UniqueName))
                                End If
                            Case Else
                                ' A QueryMeasure Tag is taken directly, with no lookup.
                                Select Case (miSender.Tag.GetType Is GetType(QueryMeasure))
                                    Case True
                                        mvarExceptionMeasure = CType(miSender.Tag, QueryMeasure)
                                End Select
                        End Select
                End Select
            End If

            ' First block: builds the high-end query.
            Select Case (miSender.Tag.GetType Is GetType(QueryTableParserMember))
                Case True
                    Dim qtpm As QueryTableParserMember = CType(miSender.Tag, QueryTableParserMember)
                    ' A measure without a MeasureMap entry ends the whole handler, so no
                    ' notification is raised for any level.
                    If (MeasureMap(qtpm.UniqueName) Is Nothing) Then Exit Sub
                    ' With more than one MeasureMap entry, the query comes from GetExceptionMax
                    ' without the selected members, and only when CheckSelectedMeasureName returns
                    ' False; when it returns True the handler exits. With a single entry,
                    ' GetExceptionMdx builds the query against the chosen axis and members.
                    If (MeasureMap(qtpm.UniqueName) IsNot Nothing) _
                        AndAlso (MeasureMap(qtpm.UniqueName).Count > 1) Then
                        If Not CheckSelectedMeasureName(qtpm.UniqueName) Then
                            sValueMaxGlobal = QueryTableResult.GetExceptionMax(qtpm.UniqueName, "MAX", 1, False)
                        Else
                            Exit Sub
                        End If
                    Else
                        ' Both member variables are passed; the one not filled for this axis and
                        ' display mode is Nothing.
                        sValueMaxGlobal = QueryTableResult.GetExceptionMdx(qtpm.UniqueName, "MAX", 1, True, sAxis, selMembers, selRowMembers)
                    End If
                    ' Every produced string goes through OptimizeMdxCommand before it is kept.
                    sValueMaxGlobal = CommonRoutines.OptimizeMdxCommand(sValueMaxGlobal)
                Case Else
                    Select Case (miSender.Tag.GetType Is GetType(Member))
                        Case True
                            Dim tuple As Member = CType(miSender.Tag, Member)
                            If (MeasureMap(tuple.UniqueName) Is Nothing) Then Exit Sub
                            If (MeasureMap(tuple.UniqueName) IsNot Nothing) _
                                AndAlso (MeasureMap(tuple.UniqueName).Count > 1) Then
                                If Not CheckSelectedMeasureName(tuple.UniqueName) Then
                                    ' This Tag type passes HIGH as the level, while the other two
                                    ' Tag types pass MAX in this block.
                                    sValueMaxGlobal = QueryTableResult.GetExceptionMax(tuple.UniqueName, "HIGH", 1, False)
                                Else
                                    Exit Sub
                                End If
                            Else
                                sValueMaxGlobal = QueryTableResult.GetExceptionMdx(tuple.UniqueName, "MAX", 1, True, sAxis, selMembers, selRowMembers)
                            End If
                            sValueMaxGlobal = CommonRoutines.OptimizeMdxCommand(sValueMaxGlobal)
                        Case Else
                            Select Case (miSender.Tag.GetType Is GetType(QueryMeasure))
                                Case True
                                    ' For a QueryMeasure Tag the MeasureMap key is MeasureName,
                                    ' not a unique name.
                                    If (MeasureMap(CType(miSender.Tag, QueryMeasure).MeasureName) Is Nothing) Then Exit Sub
                                    If (MeasureMap(CType(miSender.Tag, QueryMeasure).MeasureName) IsNot Nothing) _
                                        AndAlso (MeasureMap(CType(miSender.Tag, QueryMeasure).MeasureName).Count > 1) Then
                                        If Not CheckSelectedMeasureName(CType(miSender.Tag, QueryMeasure).MeasureName) Then
                                            sValueMaxGlobal = QueryTableResult.GetExceptionMax(CType(miSender.Tag, QueryMeasure).MeasureName, "MAX", 1, False)
                                        Else
                                            Exit Sub
                                        End If
                                    Else
                                        sValueMaxGlobal = QueryTableResult.GetExceptionMdx(CType(miSender.Tag, QueryMeasure).MeasureName, "MAX", 1, True, sAxis, selMembers, selRowMembers)
                                    End If
                                    sValueMaxGlobal = CommonRoutines.OptimizeMdxCommand(sValueMaxGlobal)
                            End Select
                    End Select
            End Select

            ' Second block: builds the middle query with the same checks and exits as the first.
            Select Case (miSender.Tag.GetType Is GetType(QueryTableParserMember))
                Case True
                    Dim qtpm As QueryTableParserMember = CType(miSender.Tag, QueryTableParserMember)
                    If (MeasureMap(qtpm.UniqueName) Is Nothing) Then Exit Sub
                    If (MeasureMap(qtpm.UniqueName) IsNot Nothing) _
                        AndAlso (MeasureMap(qtpm.UniqueName).Count > 1) Then
                        If Not CheckSelectedMeasureName(qtpm.UniqueName) Then
                            ' In the multi-entry case the middle level has its own helper,
                            ' GetExceptionMiddle, which is called without a level string.
                            sValueMiddleGlobal = QueryTableResult.GetExceptionMiddle(qtpm.UniqueName, 1, False)
                        Else
                            Exit Sub
                        End If
                    Else
                        ' In the single-entry case GetExceptionMdx builds the middle level with
                        ' MIDDLE and the selected axis and members.
                        sValueMiddleGlobal = QueryTableResult.GetExceptionMdx(qtpm.UniqueName, "MIDDLE", 1, True, sAxis, selMembers, selRowMembers)
                    End If
                    sValueMiddleGlobal = CommonRoutines.OptimizeMdxCommand(sValueMiddleGlobal)
                Case Else
                    Select Case (miSender.Tag.GetType Is GetType(Member))
                        Case True
                            Dim tuple As Member = CType(miSender.Tag, Member)
                            If (MeasureMap(tuple.UniqueName) Is Nothing) Then Exit Sub
                            If (MeasureMap(tuple.UniqueName) IsNot Nothing) _
                                AndAlso (MeasureMap(tuple.UniqueName).Count > 1) Then
                                If Not CheckSelectedMeasureName(tuple.UniqueName) Then
                                    sValueMiddleGlobal = QueryTableResult.GetExceptionMiddle(tuple.UniqueName, 1, False)
                                Else
                                    Exit Sub
                                End If
                            Else
                                sValueMiddleGlobal = QueryTableResult.GetExceptionMdx(tuple.UniqueName, "MIDDLE", 1, True, sAxis, selMembers, selRowMembers)
                            End If
                            sValueMiddleGlobal = CommonRoutines.OptimizeMdxCommand(sValueMiddleGlobal)
                        Case Else
                            Select Case (miSender.Tag.GetType Is GetType(QueryMeasure))
                                Case True
                                    If (MeasureMap(CType(miSender.Tag, QueryMeasure).MeasureName) Is Nothing) Then Exit Sub
                                    If (MeasureMap(CType(miSender.Tag, QueryMeasure).MeasureName) IsNot Nothing) _
                                        AndAlso (MeasureMap(CType(miSender.Tag, QueryMeasure).MeasureName).Count > 1) Then
                                        If Not CheckSelectedMeasureName(CType(miSender.Tag, QueryMeasure).MeasureName) Then
                                            sValueMiddleGlobal = QueryTableResult.GetExceptionMiddle(CType(miSender.Tag, QueryMeasure).MeasureName, 1, False)
                                        Else
                                            Exit Sub
                                        End If
                                    Else
                                        sValueMiddleGlobal = QueryTableResult.GetExceptionMdx(CType(miSender.Tag, QueryMeasure).MeasureName, "MIDDLE", 1, True, sAxis, selMembers, selRowMembers)
                                    End If
                                    sValueMiddleGlobal = CommonRoutines.OptimizeMdxCommand(sValueMiddleGlobal)
                            End Select
                    End Select
            End Select

            ' Third block: builds the low query with the same MeasureMap and
            ' CheckSelectedMeasureName gates.
            Select Case (miSender.Tag.GetType Is GetType(QueryTableParserMember))
                Case True
                    Dim qtpm As QueryTableParserMember = CType(miSender.Tag, QueryTableParserMember)
                    If (MeasureMap(qtpm.UniqueName) Is Nothing) Then Exit Sub
                    If (MeasureMap(qtpm.UniqueName) IsNot Nothing) _
                        AndAlso (MeasureMap(qtpm.UniqueName).Count > 1) Then
                        If Not CheckSelectedMeasureName(qtpm.UniqueName) Then
                            ' For this Tag type the multi-entry low query comes from
                            ' GetExceptionMdx with LOW on the COL axis, with no selected members
                            ' and False in place of True.
                            sValueMinGlobal = QueryTableResult.GetExceptionMdx(qtpm.UniqueName, "LOW", 1, False, "COL", Nothing, Nothing)
                        Else
                            Exit Sub
                        End If
                    Else
                        sValueMinGlobal = QueryTableResult.GetExceptionMdx(qtpm.UniqueName, "LOW", 1, True, sAxis, selMembers, selRowMembers)
                    End If
                    sValueMinGlobal = CommonRoutines.OptimizeMdxCommand(sValueMinGlobal)
                Case Else
                    Select Case (miSender.Tag.GetType Is GetType(Member))
                        Case True
                            Dim tuple As Member = CType(miSender.Tag, Member)
                            If (MeasureMap(tuple.UniqueName) Is Nothing) Then Exit Sub
                            If (MeasureMap(tuple.UniqueName) IsNot Nothing) _
                                AndAlso (MeasureMap(tuple.UniqueName).Count > 1) Then
                                If Not CheckSelectedMeasureName(tuple.UniqueName) Then
                                    ' The Member Tag calls GetExceptionMin in the multi-entry
                                    ' case.
                                    sValueMinGlobal = QueryTableResult.GetExceptionMin(tuple.UniqueName, 1, False)
                                Else
                                    Exit Sub
                                End If
                            Else
                                sValueMinGlobal = QueryTableResult.GetExceptionMdx(tuple.UniqueName, "LOW", 1, True, sAxis, selMembers, selRowMembers)
                            End If
                            sValueMinGlobal = CommonRoutines.OptimizeMdxCommand(sValueMinGlobal)
                        Case Else
                            Select Case (miSender.Tag.GetType Is GetType(QueryMeasure))
                                Case True
                                    If (MeasureMap(CType(miSender.Tag, QueryMeasure).MeasureName) Is Nothing) Then Exit Sub
                                    If (MeasureMap(CType(miSender.Tag, QueryMeasure).MeasureName) IsNot Nothing) _
                                        AndAlso (MeasureMap(CType(miSender.Tag, QueryMeasure).MeasureName).Count > 1) _
                                        Then
                                        If Not CheckSelectedMeasureName(CType(miSender.Tag, QueryMeasure).MeasureName) Then
                                            ' Same call shape as the QueryTableParserMember case:
                                            ' LOW on the COL axis with no selected members.
                                            sValueMinGlobal = QueryTableResult.GetExceptionMdx(CType(miSender.Tag, QueryMeasure).MeasureName, "LOW", 1, False, "COL", Nothing, Nothing)
                                        Else
                                            Exit Sub
                                        End If
                                    Else
                                        sValueMinGlobal = QueryTableResult.GetExceptionMdx(CType(miSender.Tag, QueryMeasure).MeasureName, "LOW", 1, True, sAxis, selMembers, selRowMembers)
                                    End If
                                    sValueMinGlobal = CommonRoutines.OptimizeMdxCommand(sValueMinGlobal)
                            End Select
                    End Select
            End Select
        End If
        Finally
            ' Runs on every way out of the Try, including the early Exit Sub returns, so the wait
            ' cursor never stays on.
            Cursor = Cursors.Default
        End Try

        ' All three are empty when no exception is defined, when the Tag is of another type, or
        ' when the query methods returned empty text.
        If sValueMinGlobal = "" _
            AndAlso sValueMaxGlobal = "" _
            AndAlso sValueMiddleGlobal = "" Then
            Exit Sub
        Else
            ' Strings are added in the order max, middle, low.
            If sValueMaxGlobal <> "" Then selMeasures.Add(sValueMaxGlobal)
            If sValueMiddleGlobal <> "" Then selMeasures.Add(sValueMiddleGlobal)
            If sValueMinGlobal <> "" Then selMeasures.Add(sValueMinGlobal)
        End If

        ' At least one string is non-empty at this point, so the list holds one to three entries.
        If selMeasures.Count = 0 Then Exit Sub
        ' With exactly one level produced, only the matching single-level property is raised. For
        ' example, only a middle string gives IsolateMiddle with that string.
        If selMeasures.Count = 1 Then

            If sValueMaxGlobal <> "" Then 'MAX
                OnPropertyChanged(PropertyEnum.IsolateMax, sValueMaxGlobal)
            ElseIf sValueMiddleGlobal <> "" Then 'Middle
                OnPropertyChanged(PropertyEnum.IsolateMiddle, sValueMiddleGlobal)
            ElseIf sValueMinGlobal <> "" Then 'MIN
                OnPropertyChanged(PropertyEnum.IsolateMin, sValueMinGlobal)
            End If
        Else
            ' With two or three levels produced, the list is rebuilt with all three strings, empty
            ' ones included. It then always has three entries in the fixed order max, middle, low.
            ' For example, max and low set with middle empty gives max, an empty string, low.
            selMeasures.Clear()
            selMeasures.Add(sValueMaxGlobal)
            selMeasures.Add(sValueMiddleGlobal)
            selMeasures.Add(sValueMinGlobal)
            ' The count is always three here, so IsolateAll is raised with the whole list.
            If selMeasures.Count > 0 Then OnPropertyChanged(PropertyEnum.IsolateAll, selMeasures)
        End If

    End Sub

End Class
End Namespace
