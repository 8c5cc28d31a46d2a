' Turns a right-click on the cube grid into an MDX command that isolates exception cells, either
' the low ones or the middle ones, for the measure attached to the clicked menu item. Both
' handlers follow the same path. They read the stored mouse row or column, fetch that line's
' members in the form the current display mode uses, and resolve the menu item's Tag to a measure.
' They then generate the query text under a temporarily replaced WITH clause and, if a command was
' produced, publish it through OnPropertyChanged. The handlers share the mvarExceptionMeasure
' field and the QueryTableResult WITH clause, and both are restored or reset on every run.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports System.Collections.Generic

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Exceptions Analysis"

    ''' <summary>
    ''' Handles the "isolate minimum exception" menu command. It reaches the query generator only
    ''' when the sender is a menu item carrying a Tag and an exception is defined on the current
    ''' result. In every other case it returns without raising any event.
    ''' </summary>
    Private Sub OnIsolateMinException(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If sender Is Nothing Then Exit Sub
        ' This compares exact runtime types, so a class derived from ToolStripMenuItem is rejected
        ' here, just like any other sender.
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim mnuSender As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If mnuSender Is Nothing Then Exit Sub
        If mnuSender.Tag Is Nothing Then Exit Sub

        ' Every Exit Sub from here on sits inside the Try, so the Finally block still resets the
        ' cursor and the WITH clause on those early returns.
        Me.Cursor = Cursors.WaitCursor
        Dim myMdxCommand As String = ""
        Dim myWithClause As String = Nothing
        Try

        ' This is cleared on each click so a measure resolved by an earlier click is never reused.
        ' It stays Nothing when the Tag matches no entry in QueryMeasures.
        mvarExceptionMeasure = Nothing

        ' These are the grid coordinates held in the class's mouse fields. Only the row is used
        ' when measures lie on rows, and only the column when they lie on columns.
        Dim col As Integer = Me.mvarMouseCol
        Dim row As Integer = Me.mvarMouseRow

        ' The axis is carried as the text "COL" or "ROW" because GetExceptionMdx takes it in that
        ' form.
        Dim measAxisPosition As String = "COL"
        If Me.QueryTableResult.MeasuresAxisPosition = PositionMeasuresEnum.Row Then
            measAxisPosition = "ROW"
        End If

        Dim cellElements As QueryAdomdCellMembers = Nothing
        Dim parserElements As QueryTableParserMembers = Nothing
        ' Exactly one of the two element sets gets filled. For example, with measures on rows in
        ' Full display mode, GetFullMembersRow fills parserElements and cellElements stays
        ' Nothing, and both are still passed on to GetExceptionMdx.
        If measAxisPosition = "ROW" Then
            If Me.DisplayMode = DisplayModeEnum.Full Then
                parserElements = Me.QueryTableResult.GetFullMembersRow(GridQueryControl, row)
            Else
                cellElements = Me.QueryTableResult.GetFastDrillDownRowElements(GridQueryControl, row)
            End If
        Else
            If Me.DisplayMode = DisplayModeEnum.Full Then
                parserElements = Me.QueryTableResult.GetFullMembersCol(GridQueryControl, col)
            Else
                cellElements = Me.QueryTableResult.GetFastDrillDownColumnElements(GridQueryControl, col)
            End If
        End If

        ' When no exception is defined, nothing is generated: myMdxCommand stays "", myWithClause
        ' stays Nothing, and no event is raised.
        If Me.QueryTableResult.IsExceptionDefined = True Then
            If Me.QueryTableResult.QueryMeasures IsNot Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 0 Then
                ' A Tag can hold a parser member, an ADOMD Member or a QueryMeasure. The two
                ' member kinds are looked up in QueryMeasures by UniqueName, while a QueryMeasure
                ' is used as it is.
                If mnuSender.Tag.GetType Is GetType(QueryTableParserMember) Then

                    Dim testObj As QueryTableParserMember = mnuSender.Tag
                    If Me.QueryTableResult.QueryMeasures.Item(testObj.UniqueName) IsNot Nothing Then  ' OK
                        mvarExceptionMeasure = Me.QueryTableResult.QueryMeasures.Item(testObj.UniqueName)
                    End If

                ElseIf mnuSender.Tag.GetType Is GetType(Member) Then

                    Dim testObj As Member = mnuSender.Tag
                    If Me.QueryTableResult.QueryMeasures.Item(testObj.UniqueName) IsNot Nothing Then 'OK
                        mvarExceptionMeasure = Me.QueryTableResult.QueryMeasures.Item(testObj.UniqueName)
                    End If

                ElseIf mnuSender.Tag.GetType Is GetType(QueryMeasure) Then

                    ' OK
                    mvarExceptionMeasure = mnuSender.Tag

                End If
            End If


            ' Set after the measure lookup for this click and before any query text is generated,
            ' and put back when the run ends.
            myWithClause = Me.QueryTableResult.WithClause
            ' The original clause is kept in myWithClause so that the Finally block can put it
            ' back even if generation throws or exits early.
            Me.QueryTableResult.WithClause = WithClauseCotrrection()


            ' pe linie
            If mnuSender.Tag.GetType Is GetType(QueryTableParserMember) Then
                Dim testObj As QueryTableParserMember = mnuSender.Tag
                ' A member whose unique name has no MeasureMap entry cannot be analysed. The user
                ' is told to repeat the steps and the handler leaves without producing a command.
                If MeasureMap(testObj.UniqueName) Is Nothing Then 'OK
                    Dim objMsg As GarroTix.Common.UI.ModalMessageBox = New GarroTix.Common.UI.ModalMessageBox
                    Dim objB(1) As String
                    objB(0) = "&Ok"
                    objMsg.ButtonText = objB
                    objMsg.Show(Me.ParentForm, "Exception Members", "I have lost your measure. Sorry." & System.Environment.NewLine & "Please do the analysis steps again.", GarroTix.Common.UI.MessageBoxIcons.StopError)
                    Exit Sub
                End If

                ' With more than one mapped entry, the handler stops when CheckSelectedMeasureName
                ' returns True, and otherwise builds a GetExceptionMin query. With a single entry
                ' it builds a "LOW" query that uses the clicked line's context instead.
                If MeasureMap(testObj.UniqueName).Count > 1 Then ' OK
                    If CheckSelectedMeasureName(testObj.UniqueName) = True Then Exit Sub
                    myMdxCommand = Me.QueryTableResult.GetExceptionMin(testObj.UniqueName, 1, False)
                Else
                    myMdxCommand = Me.QueryTableResult.GetExceptionMdx(testObj.UniqueName, "LOW", 1, True, measAxisPosition, cellElements, parserElements)
                End If
                ' Whichever generator produced the text, it goes through OptimizeMdxCommand before
                ' being published.
                myMdxCommand = OptimizeMdxCommand(myMdxCommand)
            ElseIf mnuSender.Tag.GetType Is GetType(Member) Then
                Dim testObj As Member = mnuSender.Tag
                If MeasureMap(testObj.UniqueName) Is Nothing Then 'OK
                    Dim objMsg As GarroTix.Common.UI.ModalMessageBox = New GarroTix.Common.UI.ModalMessageBox
                    Dim objB(1) As String
                    objB(0) = "&Ok"
                    objMsg.ButtonText = objB
                    objMsg.Show(Me.ParentForm, "Exception Members", "I have lost your measure. Sorry." & System.Environment.NewLine & "Please do the analysis steps again.", GarroTix.Common.UI.MessageBoxIcons.StopError)
                    Exit Sub
                End If
                If MeasureMap(testObj.UniqueName).Count > 1 Then 'OK
                    If CheckSelectedMeasureName(testObj.UniqueName) = True Then Exit Sub 'OK
                    myMdxCommand = Me.QueryTableResult.GetExceptionMin(testObj.UniqueName, 1, False)
                Else
                    myMdxCommand = Me.QueryTableResult.GetExceptionMdx(testObj.UniqueName, "LOW", 1, True, measAxisPosition, cellElements, parserElements)
                End If
                myMdxCommand = OptimizeMdxCommand(myMdxCommand)
            ElseIf mnuSender.Tag.GetType Is GetType(QueryMeasure) Then
                Dim testObj As QueryMeasure = mnuSender.Tag
                ' QueryMeasure tags are keyed by MeasureName rather than UniqueName. If that key
                ' is missing, the handler leaves silently, with no message box.
                If MeasureMap(testObj.MeasureName) Is Nothing Then
                    Exit Sub
                End If
                If MeasureMap(testObj.MeasureName).Count > 1 Then
                    If CheckSelectedMeasureName(testObj.MeasureName) = True Then Exit Sub
                    myMdxCommand = Me.QueryTableResult.GetExceptionMin(testObj.MeasureName, 1, False)
                Else
                    myMdxCommand = Me.QueryTableResult.GetExceptionMdx(testObj.MeasureName, "LOW", 1, True, measAxisPosition, cellElements, parserElements)
                End If
                myMdxCommand = OptimizeMdxCommand(myMdxCommand)
            End If

        End If
        Finally
        ' myWithClause is non-Nothing only when the exception branch saved it, so the clause is
        ' restored exactly when it was replaced.
        Me.Cursor = Cursors.Default
        If myWithClause IsNot Nothing Then Me.QueryTableResult.WithClause = myWithClause
        End Try
        ' The command is published only after the cursor and WITH clause are restored. Any early
        ' exit or missing exception leaves the command empty, so no event is raised in those
        ' cases.
        If Not myMdxCommand = "" Then
            Me.OnPropertyChanged(PropertyEnum.IsolateMinExceptionCommand, myMdxCommand)
        End If

    End Sub

    ''' <summary>
    ''' Handles the "isolate no exception" menu command. It follows the same steps as the minimum
    ''' handler, but builds middle-range queries and raises IsolateMiddleExceptionCommand.
    ''' </summary>
    Private Sub OnIsolateNoException(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If sender Is Nothing Then Exit Sub
        ' As in the minimum handler, only an exact ToolStripMenuItem passes this check.
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim mnuSender As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If mnuSender Is Nothing Then Exit Sub
        If mnuSender.Tag Is Nothing Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Dim myMdxCommand As String = ""
        Dim myWithClause As String = Nothing
        Try

        ' This is reset on each run, so it stays Nothing unless the Tag below resolves to a query
        ' measure.
        mvarExceptionMeasure = Nothing

        Dim col As Integer = Me.mvarMouseCol
        Dim row As Integer = Me.mvarMouseRow

        Dim measAxisPosition As String = "COL"
        If Me.QueryTableResult.MeasuresAxisPosition = PositionMeasuresEnum.Row Then
            measAxisPosition = "ROW"
        End If

        Dim cellElements As QueryAdomdCellMembers = Nothing
        Dim parserElements As QueryTableParserMembers = Nothing
        ' Depending on the axis and display mode, either parserElements or cellElements is filled,
        ' and the other stays Nothing.
        If measAxisPosition = "ROW" Then
            If Me.DisplayMode = DisplayModeEnum.Full Then
                parserElements = Me.QueryTableResult.GetFullMembersRow(GridQueryControl, row)
            Else
                cellElements = Me.QueryTableResult.GetFastDrillDownRowElements(GridQueryControl, row)
            End If
        Else
            If Me.DisplayMode = DisplayModeEnum.Full Then
                parserElements = Me.QueryTableResult.GetFullMembersCol(GridQueryControl, col)
            Else
                cellElements = Me.QueryTableResult.GetFastDrillDownColumnElements(GridQueryControl, col)
            End If
        End If

        ' If no exception is defined, the handler ends with an empty command and raises no event.
        If Me.QueryTableResult.IsExceptionDefined = True Then
            If Me.QueryTableResult.QueryMeasures IsNot Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 0 Then
                If mnuSender.Tag.GetType Is GetType(QueryTableParserMember) Then

                    Dim testObj As QueryTableParserMember = mnuSender.Tag
                    If Me.QueryTableResult.QueryMeasures.Item(testObj.UniqueName) IsNot Nothing Then  ' Ok
                        mvarExceptionMeasure = Me.QueryTableResult.QueryMeasures.Item(testObj.UniqueName)
                    End If

                ElseIf mnuSender.Tag.GetType Is GetType(Member) Then

                    Dim testObj As Member = mnuSender.Tag
                    If Me.QueryTableResult.QueryMeasures.Item(testObj.UniqueName) IsNot Nothing Then ' Ok
                        mvarExceptionMeasure = Me.QueryTableResult.QueryMeasures.Item(testObj.UniqueName)
                    End If

                ElseIf mnuSender.Tag.GetType Is GetType(QueryMeasure) Then

                    ' OK
                    mvarExceptionMeasure = mnuSender.Tag

                End If
            End If

            ' Set after the measure lookup for this click and before any query text is generated,
            ' and put back when the run ends.
            myWithClause = Me.QueryTableResult.WithClause
            ' The WITH clause is replaced only after the measure has been resolved, and the
            ' Finally block restores the saved value.
            Me.QueryTableResult.WithClause = WithClauseCotrrection()

            ' pe linie
            If mnuSender.Tag.GetType Is GetType(QueryTableParserMember) Then
                Dim testObj As QueryTableParserMember = mnuSender.Tag
                ' The member has no MeasureMap entry. The message box is shown, and the Exit Sub
                ' still passes through Finally.
                If MeasureMap(testObj.UniqueName) Is Nothing Then ' Ok
                    Dim objMsg As GarroTix.Common.UI.ModalMessageBox = New GarroTix.Common.UI.ModalMessageBox
                    Dim objB(1) As String
                    objB(0) = "&Ok"

                    objMsg.Show(Me.ParentForm, "Exception Members", "I have lost your measure. Sorry." & System.Environment.NewLine & "Please do the analysis steps again.", GarroTix.Common.UI.MessageBoxIcons.StopError)
                    Exit Sub
                End If

                ' With several mapped entries, the handler either aborts through
                ' CheckSelectedMeasureName or builds GetExceptionMiddle. With one entry, it builds
                ' a "MIDDLE" query from the clicked line's elements.
                If MeasureMap(testObj.UniqueName).Count > 1 Then ' OK
                    If CheckSelectedMeasureName(testObj.UniqueName) = True Then Exit Sub
                    myMdxCommand = Me.QueryTableResult.GetExceptionMiddle(testObj.UniqueName, 1, False)
                Else
                    myMdxCommand = Me.QueryTableResult.GetExceptionMdx(testObj.UniqueName, "MIDDLE", 1, True, measAxisPosition, cellElements, parserElements)
                End If
                myMdxCommand = OptimizeMdxCommand(myMdxCommand)
            ElseIf mnuSender.Tag.GetType Is GetType(Member) Then
                Dim testObj As Member = mnuSender.Tag
                ' Same missing-entry handling as for parser members: a message, then an exit with
                ' no command.
                If MeasureMap(testObj.UniqueName) Is Nothing Then ' Ok
                    Dim objMsg As GarroTix.Common.UI.ModalMessageBox = New GarroTix.Common.UI.ModalMessageBox
                    Dim objB(1) As String
                    objB(0) = "&Ok"
                    objMsg.Show(Me.ParentForm, "Exception Members", "I have lost your measure. Sorry." & System.Environment.NewLine & "Please do the analysis steps again.", GarroTix.Common.UI.MessageBoxIcons.StopError)
                    Exit Sub
                End If
                If MeasureMap(testObj.UniqueName).Count > 1 Then ' Ok
                    If CheckSelectedMeasureName(testObj.UniqueName) = True Then Exit Sub ' OK
                    myMdxCommand = Me.QueryTableResult.GetExceptionMiddle(testObj.UniqueName, 1, False)
                Else
                    myMdxCommand = Me.QueryTableResult.GetExceptionMdx(testObj.UniqueName, "MIDDLE", 1, True, measAxisPosition, cellElements, parserElements)
                End If
                myMdxCommand = OptimizeMdxCommand(myMdxCommand)
            ElseIf mnuSender.Tag.GetType Is GetType(QueryMeasure) Then
                Dim testObj As QueryMeasure = mnuSender.Tag
                ' A QueryMeasure whose MeasureName is not mapped ends the run silently.
                If MeasureMap(testObj.MeasureName) Is Nothing Then Exit Sub
                If MeasureMap(testObj.MeasureName).Count > 1 Then
                    If CheckSelectedMeasureName(testObj.MeasureName) = True Then Exit Sub
                    myMdxCommand = Me.QueryTableResult.GetExceptionMiddle(testObj.MeasureName, 1, False)
                Else
                    myMdxCommand = Me.QueryTableResult.GetExceptionMdx(testObj.MeasureName, "MIDDLE", 1, True, measAxisPosition, cellElements, parserElements)
                End If
                myMdxCommand = OptimizeMdxCommand(myMdxCommand)
            End If

        End If
        Finally
        Me.Cursor = Cursors.Default
        ' The saved clause is restored only when the exception branch replaced it.
        If myWithClause IsNot Nothing Then Me.QueryTableResult.WithClause = myWithClause
        End Try
        If Not myMdxCommand = "" Then
            ' This raises the middle-range property rather than the minimum one, so listeners can
            ' tell the two commands apart.
            Me.OnPropertyChanged(PropertyEnum.IsolateMiddleExceptionCommand, myMdxCommand)
        End If
    End Sub

#End Region


End Class
End Namespace
