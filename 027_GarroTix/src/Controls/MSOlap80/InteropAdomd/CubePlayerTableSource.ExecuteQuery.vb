' Turns MDX text from a query editor into a parsed query and shows the returned CellSet in the
' results grid. ParseQuery builds a QueryTableResult for the editor's cube and, when the editor
' asks for it, rebuilds the query so the WITH clause also carries the measure expressions in the
' editor's WithMembers. The three ExecuteQuery overloads take a CellSet in one of three ways: one
' copies parameters first and then takes a CellSet it is given, one takes a given CellSet plus an
' async query whose execution time is kept, and the parameterless one runs the parsed query itself
' or hands it to a new thread. Each path then checks the same axis count, clears the grid up
' front, and either assigns the CellSet property or reports the outcome through OnPropertyChanged.
Option Strict Off
Option Explicit On
Imports C1.Win.C1FlexGrid
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Strings
Imports Microsoft.AnalysisServices.AdomdClient


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
Inherits CubePlayerBaseSource
Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


#Region " Variables "   '============================================================================


#End Region


#Region " Methods "   '============================================================================

    ''' <summary>
    ''' Stores the parsed query in mvarQueryTableResult and the cube in mvarCurrentCube; the
    ''' parameterless ExecuteQuery reads both later. A Nothing editor, a blank or Nothing command,
    ''' or an editor without a cube all return with mvarQueryTableResult left as Nothing.
    ''' </summary>
    Protected Overrides Sub ParseQuery(ByRef MyMdxItem As QueryEditor, ByVal MyMdxcommand As String)
        ' Reset first, so any early return below leaves no result from an earlier parse in place.
        mvarQueryTableResult = Nothing
        If MyMdxItem Is Nothing Then
        Else
            If MyMdxcommand Is Nothing Then
                Return
            End If
            If MyMdxcommand.Trim.Length <= 0 Then
                Return
            End If
            If MyMdxItem.Cube Is Nothing Then
                Return
            End If
            ' Kept in a field because the parameterless ExecuteQuery runs GetCellSet on this cube
            ' and may switch cubes based on the FROM clause.
            mvarCurrentCube = MyMdxItem.Cube
            'Create a new QueryPivotStrucure with ...
            mvarQueryTableResult = New QueryTableResult(mvarCurrentCube, MyMdxcommand, False)

            ' The flag is cleared before the merge starts, so WithMembers is merged at most once
            ' per request, even if the merge below fails.
            If MyMdxItem.CheckParamWithMembers Then
                MyMdxItem.CheckParamWithMembers = False
                If Not MyMdxItem.WithMembers Is Nothing Then
                    If MyMdxItem.WithMembers.Count > 0 Then
                        Dim ienum As IEnumerator = MyMdxItem.WithMembers.GetEnumerator
                        Dim WithMeasureCol As New StringCollection
                        Dim Lit_SelectMeasure As String = String.Empty
                        ' Starts with the parsed WITH clause, but it is only read again after
                        ' being reassigned from RemoveWithMeasureFromWithMdx.
                        Dim Lit_WithMeasure As String = mvarQueryTableResult.WithClause
                        ' Collects the WithMemberExpression of each distinct measure, each
                        ' followed by "|", the same separator used for every piece of the rebuilt
                        ' command.
                        Dim MeasureWithStringDesigner As String = String.Empty
                        ' Any exception during the merge is swallowed, and mvarQueryTableResult
                        ' keeps whichever QueryTableResult was last assigned, at first the plain
                        ' parse from above.
                        Try
                            While ienum.MoveNext
                                ' The match is on the exact runtime type, so only items whose type
                                ' is exactly Measure are merged. Subclasses and every other type
                                ' add nothing.
                                Select Case ienum.Current.GetType
                                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                                        Dim MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = ienum.Current
                                        'Add only once the Measure to with & Select
                                        If WithMeasureCol.Count > 0 Then
                                            Dim MeasureAddedIntoWith As Boolean = False
                                            For i As Integer = 0 To WithMeasureCol.Count - 1
                                                If MyMeasure.UniqueName.ToUpper.Equals(WithMeasureCol.Item(i).ToUpper) Then
                                                    MeasureAddedIntoWith = True
                                                    Exit For
                                                End If
                                            Next
                                            If Not MeasureAddedIntoWith Then
                                                WithMeasureCol.Add(MyMeasure.UniqueName)
                                                MeasureWithStringDesigner &= MyMeasure.WithMemberExpression & "|"
                                            End If
                                        Else
                                            WithMeasureCol.Add(MyMeasure.UniqueName)
                                            MeasureWithStringDesigner &= MyMeasure.WithMemberExpression & "|"
                                        End If
                                    ' Calculated members, calculated sets and named sets are
                                    ' recognised but add nothing to the query.
                                    Case GetType(LocalCalculatedMember), GetType(LocalCalculatedSet), GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)

                                End Select
                            End While

                            'Add Measure to existing with sring if it exists
                            If Not mvarQueryTableResult.WithClause = "" Then
                                'Eliminate Measure to With  including un WITH MEMBER Measure from CubePlayer.WithMembers
                                If WithMeasureCol Is Nothing Then Exit Try ' We do nothing

                                ' With no measures collected, the existing parse is kept
                                ' unchanged.
                                If WithMeasureCol.Count <= 0 Then Exit Try

                                'Return a new WITH MEMBER Measure expression without measures handled by DimensionTitle of Row and Column
                                Lit_WithMeasure = RemoveWithMeasureFromWithMdx(WithMeasureCol, "MEMBER")
                                ' Existing definitions go first and new measure expressions after
                                ' them. For example, one kept member M1 and a new measure X give
                                ' "WITH|M1|X|SELECT|...".
                                If Not Lit_WithMeasure = "" Then
                                    Lit_SelectMeasure &= "WITH|" & Lit_WithMeasure & "|"
                                    If Not MeasureWithStringDesigner = "" Then
                                        Lit_SelectMeasure &= MeasureWithStringDesigner & "|"
                                    End If
                                Else
                                    ' When nothing is kept from the old WITH clause, the keyword
                                    ' is written only if there are new expressions, so no empty
                                    ' WITH is produced.
                                    If Not MeasureWithStringDesigner = "" Then
                                        Lit_SelectMeasure &= "WITH|" & MeasureWithStringDesigner & "|"
                                    End If
                                End If

                                'Add Query 
                                Lit_SelectMeasure &= "SELECT|"

                                'Add Query SELECT AXIS0 (Column)
                                Lit_SelectMeasure &= QueryTableResult.QueryAxisObjects(0).AxisClause & "|"

                                'Add Query Select AXIS(0) clause
                                Lit_SelectMeasure &= "ON AXIS(0)|"

                                ' AXIS(1) and its comma separator are added only when the parsed
                                ' query had at least two axes.
                                If QueryTableResult.QueryAxisObjects.Count > 1 Then
                                    'Add Query Separator
                                    Lit_SelectMeasure &= ",|"
                                    'Add Query SELECT AXIS1 (Row)
                                    Lit_SelectMeasure &= QueryTableResult.QueryAxisObjects(1).AxisClause & "|"

                                    'Add Query Select AXIS(1) clause
                                    Lit_SelectMeasure &= "ON AXIS(1)|"
                                End If
                                'Add Query Select "FROM CUBE clause
                                Lit_SelectMeasure &= "FROM|" & QueryTableResult.CubeName & "|"

                                'SELECT Where
                                If Not QueryTableResult.WhereClause = "" Then
                                    ' WHERE is the last piece, so it gets no trailing separator.
                                    Lit_SelectMeasure &= "WHERE|" & QueryTableResult.WhereClause
                                End If
                                ' The pipe-delimited text goes through OptimizeMdxCommand before
                                ' it is parsed again.
                                Lit_SelectMeasure = OptimizeMdxCommand(Lit_SelectMeasure)

                                ' Replaces the first parse with one built from the rebuilt
                                ' command.
                                mvarQueryTableResult = New QueryTableResult(mvarCurrentCube, Lit_SelectMeasure, False)
                            Else
                                'Add Measure to original MdxCommand
                                If Not MeasureWithStringDesigner = "" Then Lit_SelectMeasure = "WITH|" & MeasureWithStringDesigner & "|"
                                ' With no WITH clause in the original, the new definitions are put
                                ' in front of the untouched original command.
                                Lit_SelectMeasure &= MyMdxcommand
                                Lit_SelectMeasure = OptimizeMdxCommand(Lit_SelectMeasure)

                                'Create a new QueryPivotStrucure ...
                                mvarQueryTableResult = New QueryTableResult(mvarCurrentCube, Lit_SelectMeasure, False)
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If

            ' Applied after the merge so the default measure attaches to the final
            ' QueryTableResult. If the editor has no default measure, mvarDefaultQueryMeasure
            ' keeps its earlier value.
            If Not MyMdxItem.DefaultMeasure Is Nothing Then
                mvarDefaultQueryMeasure = New QueryMeasure
                mvarDefaultQueryMeasure.MeasureName = MyMdxItem.DefaultMeasure.UniqueName
                mvarDefaultQueryMeasure.MeasureCaption = MyMdxItem.DefaultMeasure.Name
                mvarQueryTableResult.DefaultQueryMeasure = mvarDefaultQueryMeasure
            End If

        End If
    End Sub

    ''' <summary>
    ''' Replaces ServerParameters with the caller's parameters and then validates and shows
    ''' MyCellSet the same way as the other overloads.
    ''' </summary>
    Protected Overrides Sub ExecuteQuery(ByRef MyCellSet As CellSet, ByRef MyAdomdParameters As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Parameters)
        Try
            ' Cleared up front, so ServerParameters holds only this call's parameters.
            ServerParameters.Clear()
            If Not MyAdomdParameters Is Nothing Then
                If MyAdomdParameters.Count > 0 Then
                    Dim ienum As IEnumerator = MyAdomdParameters.GetEnumerator
                    Try
                        Do While ienum.MoveNext
                            Dim pa As Parameter = ienum.Current
                            ServerParameters.Add(pa.Clone)
                        Loop
                    Finally
                        ' The enumerator is disposed in Finally, so it is released even when
                        ' adding a parameter throws.
                        If TypeOf ienum Is IDisposable Then CType(ienum, IDisposable).Dispose()
                    End Try
                End If
            End If
        Catch ex As Exception
            ' On any failure while copying, the list is emptied instead of being left partly
            ' filled.
            ServerParameters.Clear()
        End Try
        '######################### SETUP CELLSET #######################
        Dim vbCancel As Boolean
        Dim CellSetAsHtml As String = ""
        Try
            ' QueryChanged is raised and the grid cleared before any check, so every exit path
            ' below starts from an empty grid.
            OnPropertyChanged(PropertyEnum.QueryChanged, Nothing)
            GridHelperClass.ClearGrid(GridQueryResults)

            Dim errorInfo As VirtualErrorInfoBase = Nothing

            ' Nothing assigns errorInfo before this check in this overload, so a Nothing CellSet
            ' clears the grid and mvarCellSet and returns without raising an event.
            If MyCellSet Is Nothing Then
                GridHelperClass.ClearGrid(GridQueryResults)
                mvarCellSet = Nothing
                If Not errorInfo Is Nothing Then
                    OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
                End If
                Return
            End If

            'CubePlayer: Executing QueryCommand.MustCancel tests
            Dim i As Integer = MyCellSet.Axes.Count
            ' Branches on the axis count: 0 means a single scalar cell, 1 or 2 are checked for
            ' empty axes, and more than 2 is rejected.
            Select Case i
                ' A scalar result with a non-empty formatted value is shown in a dialog and ends
                ' with QueryStopped. If the value is Nothing or empty, vbCancel stays True and the
                ' empty-cellset error below is raised.
                Case 0 'Check if only one cell exists => Display CancelMeessage 
                    vbCancel = True
                    'Carefull with NULL QMs => Display a dialogResult DialogResultEmptyCellset
                    CellSetAsHtml = ""
                    If Not MyCellSet.Item(0) Is Nothing Then
                        If Not MyCellSet.Item(0).FormattedValue Is Nothing Then
                            CellSetAsHtml = MyCellSet.Item(0).FormattedValue
                        End If
                    End If
                    If Not CellSetAsHtml = "" Then
                        ' The dialog is modal. It is closed and disposed after it returns, then
                        ' the control is refreshed and the grid cleared again.
                        Dim dlg As New DialogResultEmptyCellset
                        dlg.ImageList16 = ImageList16
                        dlg.ImageList16Olap = ImageList16Olap
                        dlg.SetButtonIcons()
                        dlg.txtResult.Text = CellSetAsHtml
                        dlg.ShowDialog(Me)
                        dlg.Close()
                        dlg.Dispose()
                        dlg = Nothing
                        Me.Refresh()
                        GridHelperClass.ClearGrid(GridQueryResults)
                        OnPropertyChanged(PropertyEnum.QueryStopped, Nothing)
                        Return
                    End If
                Case 1 'Check if RowAxis is Empty => Display CancelMeessage otherwise only ColumnAxis will be executed 
                    ' With one axis, the query is cancelled only when that axis has no positions.
                    vbCancel = (MyCellSet.Axes(0).Positions.Count = 0)
                Case 2 'Check if ColumnAxis or RowAxis is Empty => Display CancelMeessage. ShowEmpty behaviour is handled by parseQuery NON EMPTY keyword
                    ' Or evaluates both counts, and either empty axis cancels. For example, 5
                    ' column positions and 0 row positions cancel the display.
                    vbCancel = (MyCellSet.Axes(0).Positions.Count = 0) Or (MyCellSet.Axes(1).Positions.Count = 0)
                Case Is > 2 'For the moment CubePlayer does not execute MDX Query with more than in two AXISes ....
                    ' More than two axes are reported with code 65535 and the method returns,
                    ' leaving the grid empty.
                    errorInfo = New ApplicationError(ErrorTypeEnum.ErrorAlert, ErrorSeverityEnum.ESCritical, 65535, _
                                    My.Resources.CubePlayerLocalization.Z0004_CELLSET_MORE_AXIS, _
                                    "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                                    "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbCrLf & "Function: ExecuteQuery()")
                    OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
                    Return
            End Select

            If Not vbCancel Then
                ' The third index argument is -1 here, where the async overload passes the query's
                ' execution time.
                Me.CellSet(False, Nothing, -1) = MyCellSet
            Else
                ' An empty result is raised as an ErrorAlert event, not as an exception, and the
                ' grid stays cleared.
                errorInfo = New ApplicationError(ErrorTypeEnum.ErrorAlert, ErrorSeverityEnum.ESCritical, 65535, _
                    My.Resources.CubePlayerLocalization.MESSAGE_EMPTY_CELLSET, _
                    "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                    "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbCrLf & "Function: ExecuteQuery()")
                GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
            End If
        Catch ex As Exception
            ' Any exception during setup or display becomes an ApplicationError raised through
            ' OnPropertyChanged and is not rethrown.
            Dim errorInfo As ApplicationError = New ApplicationError(ErrorTypeEnum.ApplicationError, _
                                                                    ErrorSeverityEnum.ESCritical, _
                                                                    ex, _
                                                                    "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource")
            OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
        End Try
    End Sub

    ''' <summary>
    ''' Set the CellSet returned by an executed MDX query to the grid
    ''' </summary>
    ''' <param name="MyCellSet"></param>
    ''' <param name="MyCPAsynQuery">GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery</param>
    Protected Overrides Sub ExecuteQuery(ByRef MyCellSet As CellSet, Optional ByRef MyCPAsynQuery As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery = Nothing)
        ' Follows the same path as the parameter overload. It differs in how two axes are judged
        ' empty and in passing the async query's execution time to the CellSet property.
        Dim CellSetAsHtml As String = ""
        Try
            OnPropertyChanged(PropertyEnum.QueryChanged, Nothing)
            GridHelperClass.ClearGrid(GridQueryResults)
            Dim errorInfo As VirtualErrorInfoBase = Nothing

            ' errorInfo is still Nothing here, so a Nothing CellSet only clears the grid and
            ' mvarCellSet.
            If MyCellSet Is Nothing Then
                GridHelperClass.ClearGrid(GridQueryResults)
                mvarCellSet = Nothing
                If Not errorInfo Is Nothing Then
                    OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
                End If
                Return
            End If

            'CubePlayer: Executing QueryCommand.MustCancel tests
            Dim vbCancel As Boolean
            Dim AxesNumber As Integer = MyCellSet.Axes.Count
            Select Case AxesNumber
                ' A scalar result with text is shown in the dialog. An empty or Nothing value
                ' falls through to the empty-cellset error.
                Case 0 'Check if only one cell exists => Display CancelMeessage 
                    vbCancel = True
                    'Carefull with NULL QMs => Display a dialogResult DialogResultEmptyCellset
                    CellSetAsHtml = ""
                    If Not MyCellSet.Item(0) Is Nothing Then
                        If Not MyCellSet.Item(0).FormattedValue Is Nothing Then
                            CellSetAsHtml = MyCellSet.Item(0).FormattedValue
                        End If
                    End If
                    If Not CellSetAsHtml = "" Then
                        Dim dlg As New DialogResultEmptyCellset
                        dlg.ImageList16 = ImageList16
                        dlg.ImageList16Olap = ImageList16Olap
                        dlg.SetButtonIcons()
                        dlg.txtResult.Text = CellSetAsHtml
                        dlg.ShowDialog(Me)
                        dlg.Close()
                        dlg.Dispose()
                        dlg = Nothing
                        Me.Refresh()
                        GridHelperClass.ClearGrid(GridQueryResults)
                        OnPropertyChanged(PropertyEnum.QueryStopped, Nothing)
                        Return
                    End If
                Case 1 'Check if RowAxis is Empty => Display CancelMeessage otherwise only ColumnAxis will be executed 
                    vbCancel = (MyCellSet.Axes(0).Positions.Count = 0)
                Case 2 'Check if ColumnAxis or RowAxis is Empty => Display CancelMeessage. ShowEmpty behaviour is handled by parseQuery NON EMPTY keyword
                    ' Only both axes being empty cancels the display. For example, 0 column
                    ' positions with 3 row positions, or 4 columns with 0 rows, still reach the
                    ' grid.
                    If (MyCellSet.Axes(0).Positions.Count = 0 AndAlso MyCellSet.Axes(1).Positions.Count = 0) Then
                        vbCancel = True
                    ElseIf (MyCellSet.Axes(0).Positions.Count = 0 AndAlso MyCellSet.Axes(1).Positions.Count > 0) Then
                        'Case of unrecognize N dimensional Axis(0): member expression is NULL
                    End If
                ' More than two axes are rejected with code 65535 before anything is shown.
                Case Is > 2 'For the moment CubePlayer does not execute MDX Query with more than in two AXISes ....
                    errorInfo = New ApplicationError(ErrorTypeEnum.ErrorAlert, ErrorSeverityEnum.ESCritical, 65535, _
                        My.Resources.CubePlayerLocalization.Z0004_CELLSET_MORE_AXIS, _
                        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                        "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbCrLf & "Function: ExecuteQuery()")
                    OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
                    Return
            End Select

            If Not vbCancel Then
                ' MyCPAsynQuery is optional. Without it, -1 is passed as the execution time.
                If Not MyCPAsynQuery Is Nothing Then
                    Me.CellSet(False, Nothing, MyCPAsynQuery.QueryExecutionTime) = MyCellSet
                Else
                    Me.CellSet(False, Nothing, -1) = MyCellSet
                End If
            Else
                ' Reached only when both axes were empty, or when a scalar result had no text.
                errorInfo = New ApplicationError(ErrorTypeEnum.ErrorAlert, ErrorSeverityEnum.ESCritical, 65535, _
                        My.Resources.CubePlayerLocalization.MESSAGE_EMPTY_CELLSET, _
                        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                        "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbCrLf & "Function: ExecuteQuery()")
                GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
            End If
        Catch ex As Exception
            ' Exceptions are reported as critical ApplicationError events and not rethrown.
            Dim errorInfo As ApplicationError = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.ESCritical, ex, "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource")
            OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
        End Try
    End Sub

    ''' <summary>
    ''' Only progressive display mode runs the query here on the calling thread. Every other mode
    ''' goes to ExecuteQueryInNewThread and returns at once.
    ''' </summary>
    Protected Overrides Sub ExecuteQuery()
        If Not DisplayMode = DisplayModeEnum.DMProgressiv Then
            ExecuteQueryInNewThread()
            Return
        End If

        Dim CellSetAsHtml As String = ""
        Try
            'Execute QueryContext clear routine
            OnPropertyChanged(PropertyEnum.QueryChanged, Nothing)
            ' Clear the existing grid results
            GridHelperClass.ClearGrid(GridQueryResults)
            Dim errorInfo As VirtualErrorInfoBase = Nothing

            '####### If current CubeName differs from current Parsed StructureQuery FromClause Change the current CUBE
            If Not QueryTableResult.FromClause = "" Then
                If Not QueryTableResult.FromClause.ToUpper.Equals(mvarCurrentCube.Name.ToUpper) Then
                    Dim newCube As Cube
                    Try
                        ' The lookup can throw or return Nothing. Both are ignored, and the query
                        ' then runs with QueryTableResult unchanged.
                        newCube = mvarCurrentCube.Client.Cube(mvarCurrentCube.Server.NetworkName, mvarCurrentCube.Database.Name, QueryTableResult.FromClause, errorInfo, True, Nothing)
                        If Not newCube Is Nothing Then
                            ' Only QueryTableResult is re-pointed. mvarCurrentCube stays the same
                            ' and is still the object that runs GetCellSet below.
                            QueryTableResult.ChangeCube(newCube)
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If

            Dim MyCellSet As CellSet
            ' errorInfo is passed along and read only in the Nothing branch below, so a failed
            ' fetch is reported only when errorInfo comes back set.
            MyCellSet = mvarCurrentCube.GetCellSet(QueryTableResult.SourceMdx, errorInfo)

            If MyCellSet Is Nothing Then
                GridHelperClass.ClearGrid(GridQueryResults)
                mvarCellSet = Nothing
                ' Unlike the CellSet-taking overloads, this branch can report an error, because
                ' GetCellSet may have filled errorInfo.
                If Not errorInfo Is Nothing Then
                    OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
                End If
                Return
            End If

            'CubePlayer: Executing QueryCommand.MustCancel tests
            Dim vbCancel As Boolean
            Dim i As Integer = MyCellSet.Axes.Count
            Select Case i
                ' Scalar results are handled as in the other overloads: text goes to the dialog,
                ' and no text becomes the empty-cellset error.
                Case 0 'Check if only one cell exists => Display CancelMeessage 
                    vbCancel = True
                    'Carefull with NULL QMs => Display a dialogResult DialogResultEmptyCellset
                    CellSetAsHtml = ""
                    If Not MyCellSet.Item(0) Is Nothing Then
                        If Not MyCellSet.Item(0).FormattedValue Is Nothing Then
                            CellSetAsHtml = MyCellSet.Item(0).FormattedValue
                        End If
                    End If
                    If Not CellSetAsHtml = "" Then
                        Dim dlg As New DialogResultEmptyCellset
                        dlg.ImageList16 = ImageList16
                        dlg.ImageList16Olap = ImageList16Olap
                        dlg.SetButtonIcons()
                        dlg.txtResult.Text = CellSetAsHtml
                        dlg.ShowDialog(Me)
                        dlg.Close()
                        dlg.Dispose()
                        dlg = Nothing
                        Me.Refresh()
                        GridHelperClass.ClearGrid(GridQueryResults)
                        OnPropertyChanged(PropertyEnum.QueryStopped, Nothing)
                        Return
                    End If
                Case 1 'Check if RowAxis is Empty => Display CancelMeessage otherwise only ColumnAxis will be executed 
                    vbCancel = (MyCellSet.Axes(0).Positions.Count = 0)
                Case 2 'Check if ColumnAxis or RowAxis is Empty => Display CancelMeessage. ShowEmpty behaviour is handled by parseQuery NON EMPTY keyword
                    ' Either empty axis cancels here, as in the parameter overload, and unlike the
                    ' async overload.
                    vbCancel = (MyCellSet.Axes(0).Positions.Count = 0) Or (MyCellSet.Axes(1).Positions.Count = 0)
                Case Is > 2 'For the moment CubePlayer does not execute MDX Query with more than in two AXISes ....
                    ' More than two axes are rejected with code 65535 after the grid was already
                    ' cleared.
                    errorInfo = New ApplicationError(ErrorTypeEnum.ErrorAlert, ErrorSeverityEnum.ESCritical, 65535, _
                        My.Resources.CubePlayerLocalization.Z0004_CELLSET_MORE_AXIS, _
                        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                        "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbCrLf & "Function: ExecuteQuery()")
                    OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
                    Return
            End Select

            If Not vbCancel Then
                ' No execution time is known on this synchronous path, so -1 is passed.
                Me.CellSet(False, Nothing, -1) = MyCellSet
            Else
                ' Cancelled results leave the grid cleared and raise an ErrorAlert with the
                ' empty-cellset message.
                errorInfo = New ApplicationError(ErrorTypeEnum.ErrorAlert, ErrorSeverityEnum.ESCritical, 65535, _
                    My.Resources.CubePlayerLocalization.MESSAGE_EMPTY_CELLSET, _
                    "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                    "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbCrLf & "Function: ExecuteQuery()")
                GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
            End If
        Catch ex As Exception
            ' Failures anywhere, including in GetCellSet, are reported as critical
            ' ApplicationError events and not rethrown.
            Dim errorInfo As ApplicationError = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.ESCritical, ex, "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource")
            OnPropertyChanged(PropertyEnum.ErrorInformation, errorInfo)
        End Try
    End Sub


#End Region


End Class
End Namespace
