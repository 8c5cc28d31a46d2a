' Turns the different kinds of query item into the parsed table result this source displays. The
' item kinds are a dashboard panel, a parameter, a designer and an editor. Each ParseQuery
' overload first clears mvarQueryTableResult and returns early on missing input. It then records
' the cube in mvarCurrentCube and builds a QueryTableResult from the cube and the MDX text. The
' panel and parameter overloads then merge the WITH expressions of Measure items into the command
' and rebuild the result. Every overload finishes by attaching a default QueryMeasure, held in
' mvarDefaultQueryMeasure, whose format string lookup depends on the server type.
Imports System.Math
Imports System.Data.SqlClient
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1Chart3D

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable

Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.ControlBase.CustomProperties

Imports GarroTix.Strings
Imports GarroTix.Utility
Imports GarroTix.WinForms

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements QueryContext.IQueryGridSyle


#Region " Legacy code -mvar-Parse mymdxitem is of type "

        '---mvar-Parse mymdxitem is of type QueryDashBoardPanel 
        Protected Overrides Sub ParseQuery(ByRef MyMdxItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel, ByVal MyMdxcommand As String)
            ' The result is cleared first, so every early return below leaves mvarQueryTableResult
            ' as Nothing and callers never see the result of an earlier query.
            mvarQueryTableResult = Nothing

            ' A missing item, a Nothing or whitespace-only command, or a missing cube ends the
            ' parse with no result; the cube is required because every QueryTableResult is built
            ' against it.
            If MyMdxItem Is Nothing Then
                Return
            End If
            If MyMdxcommand Is Nothing Then
                Return
            End If
            If MyMdxcommand.Trim.Length <= 0 Then
                Return
            End If
            If MyMdxItem.Cube Is Nothing Then
                Return
            End If

            ' The cube goes into the shared field so that the rebuilt query and the
            ' default-measure step below both use the same cube.
            mvarCurrentCube = MyMdxItem.Cube


            ' This first result is parsed from the command as given; it stays in place if the WITH
            ' merge below is skipped or throws.
            mvarQueryTableResult = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(mvarCurrentCube, MyMdxcommand, False)

            ' The flag is reset before the merge runs, which makes the merge one-shot: a later
            ' call with the same panel skips it until CheckParamWithMembers is set True again,
            ' even if this merge fails.
            If MyMdxItem.CheckParamWithMembers Then
                MyMdxItem.CheckParamWithMembers = False
                Dim mylist As IEnumerator
                If Not MyMdxItem.WithMembers Is Nothing Then
                    If MyMdxItem.WithMembers.Count > 0 Then

                        mylist = MyMdxItem.WithMembers.GetEnumerator
                        ' localWithMeasures records the unique names already taken, and WithMdxtmp
                        ' collects their WITH expressions, each followed by "|".
                        Dim localWithMeasures As New StringCollection
                        Dim AddedmeasureFlag As Boolean
                        Dim WithMdxtmp As String = String.Empty
                        ' This starts as the parsed WITH clause but is overwritten before the only
                        ' branch that reads it.
                        Dim WithmeasureFromTableResult As String = mvarQueryTableResult.WithClause
                        Dim myNewQueryWithMembers As String = String.Empty
                        Try
                            Do While mylist.MoveNext
                                ' GetType Is compares the exact runtime type, so only items whose
                                ' type is exactly Measure contribute; subclasses and every other
                                ' type, including the three listed below, add nothing.
                                If mylist.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                                    Dim mymeasrue As Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(mylist.Current, Connectors.MSOlap80.AdomdInterop.Server.Measure)
                                    'it seems that there is a bug so i have to checked if i already added or not
                                    If localWithMeasures.Count > 0 Then
                                        ' The names are compared upper-cased, so
                                        ' "[Measures].[Sales]" and "[MEASURES].[sales]" count as
                                        ' one. Example: items N1/e1, N1/e1, N2/e2 leave
                                        ' localWithMeasures = {N1, N2} and WithMdxtmp = "e1|e2|".
                                        AddedmeasureFlag = False
                                        For ixWithSet As Integer = 0 To localWithMeasures.Count - 1
                                            If mymeasrue.UniqueName.ToUpper.Equals(localWithMeasures(ixWithSet).ToUpper) Then
                                                AddedmeasureFlag = True
                                                Exit For
                                            End If
                                        Next
                                        If Not AddedmeasureFlag Then
                                            localWithMeasures.Add(mymeasrue.UniqueName)
                                            WithMdxtmp &= mymeasrue.WithMemberExpression & "|"
                                        End If
                                    Else
                                        ' The first measure is added without a search because
                                        ' there is nothing yet to compare against.
                                        localWithMeasures.Add(mymeasrue.UniqueName)
                                        WithMdxtmp &= mymeasrue.WithMemberExpression & "|"
                                    End If
                                ElseIf mylist.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember) Then
                                    Continue Do
                                ElseIf mylist.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet) Then
                                    Continue Do
                                ElseIf mylist.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.NamedSet) Then
                                    Continue Do
                                End If
                            Loop
                            ' There are two paths. If parsing the original command found a WITH
                            ' clause, the whole command is rebuilt from its parsed parts.
                            ' Otherwise the collected expressions are just placed in front of the
                            ' original text.
                            If mvarQueryTableResult.WithClause <> "" Then
                                'if we created a default MDX command which create a "WITH MEMBER"
                                If Not localWithMeasures Is Nothing Then
                                    ' If no Measure item was collected, nothing is rebuilt and the
                                    ' result from the original command stands, even though that
                                    ' command had a WITH clause.
                                    If localWithMeasures.Count > 0 Then
                                        ' RemoveWithMeasureFromWithMdx receives the collected
                                        ' unique names and the keyword "MEMBER". The text it
                                        ' returns, when non-empty, opens the new WITH section
                                        ' ahead of the collected expressions.
                                        WithmeasureFromTableResult = RemoveWithMeasureFromWithMdx(localWithMeasures, "MEMBER")
                                        ' Worked example: returned text "r" with WithMdxtmp "e1|"
                                        ' gives "WITH|r|e1||"; an empty returned text gives
                                        ' "WITH|e1||"; if both are empty, no WITH section is
                                        ' written.
                                        If WithmeasureFromTableResult <> "" Then
                                            myNewQueryWithMembers &= "WITH" & "|" & WithmeasureFromTableResult & "|"
                                            If WithMdxtmp <> "" Then
                                                myNewQueryWithMembers &= WithMdxtmp & "|"
                                            End If
                                        ElseIf WithMdxtmp <> "" Then
                                            myNewQueryWithMembers &= "WITH" & "|" & WithMdxtmp & "|"
                                        End If
                                        ' The SELECT part is reassembled from the parsed axes of
                                        ' QueryTableResult. Only axis 0 and, when present, axis 1
                                        ' are written, and axis 0 is read without a count check,
                                        ' so an empty axis list throws into the Catch below.
                                        myNewQueryWithMembers &= "SELECT" & "|"
                                        myNewQueryWithMembers &= QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                                        myNewQueryWithMembers &= "ON AXIS(0)" & "|"
                                        ' Example with two axes a0 and a1, cube c and slicer w:
                                        ' "…SELECT|a0|ON AXIS(0)|,|a1|ON AXIS(1)|FROM|c|WHERE|w".
                                        If QueryTableResult.QueryAxisObjects.Count > 1 Then
                                            myNewQueryWithMembers &= "," & "|"
                                            myNewQueryWithMembers &= QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                                            myNewQueryWithMembers &= "ON AXIS(1)" & "|"
                                        End If
                                        myNewQueryWithMembers &= "FROM" & "|"
                                        myNewQueryWithMembers &= QueryTableResult.CubeName & "|"
                                        ' WHERE is added last, with no trailing "|", and only when
                                        ' the parsed slicer text is non-empty.
                                        If QueryTableResult.WhereClause <> "" Then
                                            myNewQueryWithMembers &= "WHERE" & "|" & QueryTableResult.WhereClause
                                        End If
                                        ' The "|"-joined text is passed through
                                        ' OptimizeMdxCommand, and the output is parsed into a new
                                        ' QueryTableResult that replaces the first one.
                                        myNewQueryWithMembers = CommonRoutines.OptimizeMdxCommand(myNewQueryWithMembers)

                                        mvarQueryTableResult = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(mvarCurrentCube, myNewQueryWithMembers, False)
                                    End If

                                End If
                            Else
                                ' This branch prepends the collected expressions, if any, to the
                                ' original command.
                                If WithMdxtmp <> "" Then myNewQueryWithMembers = "WITH" & "|" & WithMdxtmp & "|"
                                ' Example: collected "e1|e2|" and command "SELECT …" give
                                ' "WITH|e1|e2||SELECT …"; with nothing collected, the command
                                ' reaches OptimizeMdxCommand unchanged.
                                myNewQueryWithMembers &= MyMdxcommand
                                myNewQueryWithMembers = CommonRoutines.OptimizeMdxCommand(myNewQueryWithMembers)
                                mvarQueryTableResult = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(mvarCurrentCube, myNewQueryWithMembers, False)
                            End If

                        Catch ex As Exception
                            ' A failure anywhere in the merge is only traced as a warning.
                            ' mvarQueryTableResult keeps the last result that was built
                            ' successfully, and the default-measure step still runs.
                            System.Diagnostics.Trace.TraceWarning(ex.ToString())
                        End Try
                    End If
                End If

            End If
            ' This step sits outside the Try, so an exception here reaches the caller. It copies
            ' the default measure's unique name and caption into a new QueryMeasure, shared
            ' through mvarDefaultQueryMeasure, and attaches it to the current result.
            If Not mvarCurrentCube.DefaultMeasure Is Nothing Then

                mvarDefaultQueryMeasure = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                mvarDefaultQueryMeasure.MeasureName = mvarCurrentCube.DefaultMeasure.UniqueName
                mvarDefaultQueryMeasure.MeasureCaption = mvarCurrentCube.DefaultMeasure.Name

                CType(mvarQueryTableResult, QueryContext.QueryTableResult).DefaultQueryMeasure = mvarDefaultQueryMeasure

                ' The format string source is chosen by server type. For a server not among the
                ' four listed types, FormatString is the value of the property at index 20 of the
                ' object returned by MeasureAboutFromUniqueName_CellSetStart. For the four listed
                ' types, it comes from MeasureFormatFromUniqueName_CellSetStart.
                If Not (CType(MyMdxItem, Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2000_Analysis_Services OrElse _
                 CType(MyMdxItem, Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2000_Analysis_Services_DM OrElse _
                 CType(MyMdxItem, Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MS_SQL_Server_2000_Proclarity_For_XML OrElse _
                  CType(MyMdxItem, Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase).Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2005_Analysis_Services_DM) Then

                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = CStr(mvarCurrentCube.MeasureAboutFromUniqueName_CellSetStart(mvarCurrentCube.DefaultMeasure.UniqueName, "").Properties.Item(20).Value)
                Else
                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = mvarCurrentCube.MeasureFormatFromUniqueName_CellSetStart(mvarCurrentCube.DefaultMeasure.UniqueName, "")
                End If
            End If
        End Sub

        '---mvar-Parse mymdxitem is of type QueryParameter 
        Protected Overrides Sub ParseQuery(ByRef MyMdxItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter)
            ' The flow matches the panel overload, with three differences. The command comes from
            ' the parameter itself, while the cube, default measure and server are read through
            ' its Parent. There is no one-shot flag, so the merge runs on every call whenever
            ' WithMembers is non-empty.
            mvarQueryTableResult = Nothing
            Dim MyMdxcommand As String = ""
            If MyMdxItem Is Nothing Then
                Return
            End If
            ' Parent is required because the cube, the default measure and the server type are all
            ' read through it.
            If MyMdxItem.Parent Is Nothing Then
                Return
            End If
            If MyMdxItem.MdxCommand Is Nothing Then
                Return
            End If
            If MyMdxItem.MdxCommand.Trim.Length <= 0 Then
                Return
            End If

            If MyMdxItem.Parent.Cube Is Nothing Then
                Return
            End If

            ' The command is taken only after every check has passed, so MyMdxcommand stays empty
            ' on every early return.
            MyMdxcommand = MyMdxItem.MdxCommand
            mvarCurrentCube = MyMdxItem.Parent.Cube


            mvarQueryTableResult = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(mvarCurrentCube, MyMdxcommand, False)

            If Not MyMdxItem.WithMembers Is Nothing Then
                If MyMdxItem.WithMembers.Count > 0 Then
                    Dim mylist As IEnumerator
                    mylist = MyMdxItem.WithMembers.GetEnumerator
                    Dim localWithMeasures As New StringCollection
                    Dim WithMdxtmp As String = String.Empty
                    Dim WithmeasureFromTableResult As String = mvarQueryTableResult.WithClause
                    Dim myNewQueryWithMembers As String = String.Empty
                    Try
                        Do While mylist.MoveNext
                            If mylist.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                                Dim mymeasrue As Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(mylist.Current, Connectors.MSOlap80.AdomdInterop.Server.Measure)
                                ' Unlike the panel overload, unique names are not checked for
                                ' repeats here. Two Measure items with the same name both add
                                ' their expression, for example "e1|e1|".
                                localWithMeasures.Add(mymeasrue.UniqueName)
                                WithMdxtmp &= mymeasrue.WithMemberExpression & "|"
                            ElseIf mylist.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember) Then
                                Continue Do
                            ElseIf mylist.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet) Then
                                Continue Do
                            ElseIf mylist.Current.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.NamedSet) Then
                                Continue Do
                            End If
                        Loop
                        ' The rebuild rules match the panel overload. If a parsed WITH clause is
                        ' present, the command is rebuilt from the axes, cube name and WHERE text.
                        ' If it is absent, the collected expressions are prefixed to the original
                        ' command.
                        If mvarQueryTableResult.WithClause <> "" Then
                            'if we created a default MDX command which create a "WITH MEMBER"
                            If Not localWithMeasures Is Nothing Then
                                If localWithMeasures.Count > 0 Then
                                    WithmeasureFromTableResult = RemoveWithMeasureFromWithMdx(localWithMeasures, "MEMBER")
                                    If WithmeasureFromTableResult <> "" Then
                                        myNewQueryWithMembers &= "WITH" & "|" & WithmeasureFromTableResult & "|"
                                        If WithMdxtmp <> "" Then
                                            myNewQueryWithMembers &= WithMdxtmp & "|"
                                        End If
                                    ElseIf WithMdxtmp <> "" Then
                                        myNewQueryWithMembers &= "WITH" & "|" & WithMdxtmp & "|"
                                    End If
                                    myNewQueryWithMembers &= "SELECT" & "|"
                                    ' As in the panel overload, only axes 0 and 1 are carried into
                                    ' the rebuilt command, and an empty axis list throws into the
                                    ' Catch.
                                    myNewQueryWithMembers &= QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                                    myNewQueryWithMembers &= "ON AXIS(0)" & "|"
                                    If QueryTableResult.QueryAxisObjects.Count > 1 Then
                                        myNewQueryWithMembers &= "," & "|"
                                        myNewQueryWithMembers &= QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                                        myNewQueryWithMembers &= "ON AXIS(1)" & "|"
                                    End If
                                    myNewQueryWithMembers &= "FROM" & "|"
                                    myNewQueryWithMembers &= QueryTableResult.CubeName & "|"
                                    If QueryTableResult.WhereClause <> "" Then
                                        myNewQueryWithMembers &= "WHERE" & "|" & QueryTableResult.WhereClause
                                    End If
                                    myNewQueryWithMembers = CommonRoutines.OptimizeMdxCommand(myNewQueryWithMembers)

                                    mvarQueryTableResult = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(mvarCurrentCube, myNewQueryWithMembers, False)
                                End If

                            End If
                        Else
                            If WithMdxtmp <> "" Then myNewQueryWithMembers = "WITH" & "|" & WithMdxtmp & "|"
                            myNewQueryWithMembers &= MyMdxcommand
                            myNewQueryWithMembers = CommonRoutines.OptimizeMdxCommand(myNewQueryWithMembers)
                            mvarQueryTableResult = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(mvarCurrentCube, myNewQueryWithMembers, False)
                        End If

                    Catch ex As Exception
                        ' Merge failures are traced and swallowed, and the last successfully built
                        ' result remains in mvarQueryTableResult.
                        System.Diagnostics.Trace.TraceWarning(ex.ToString())
                    End Try
                End If
            End If
            ' The default measure is read from Parent.DefaultMeasure, and its format lookup goes
            ' through Parent.Cube and Parent.Server. This step runs outside the Try, so errors
            ' here propagate.
            If Not MyMdxItem.Parent.DefaultMeasure Is Nothing Then

                mvarDefaultQueryMeasure = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                mvarDefaultQueryMeasure.MeasureName = MyMdxItem.Parent.DefaultMeasure.UniqueName
                mvarDefaultQueryMeasure.MeasureCaption = MyMdxItem.Parent.DefaultMeasure.Name

                CType(mvarQueryTableResult, QueryContext.QueryTableResult).DefaultQueryMeasure = mvarDefaultQueryMeasure

                ' The same four-server-type rule as the panel overload decides between the
                ' property at index 20 and the direct format lookup.
                If Not (MyMdxItem.Parent.Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2000_Analysis_Services OrElse _
                MyMdxItem.Parent.Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2000_Analysis_Services_DM OrElse _
                MyMdxItem.Parent.Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MS_SQL_Server_2000_Proclarity_For_XML OrElse _
                 MyMdxItem.Parent.Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2005_Analysis_Services_DM) Then

                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = CStr(MyMdxItem.Parent.Cube.MeasureAboutFromUniqueName_CellSetStart(MyMdxItem.Parent.DefaultMeasure.UniqueName, "").Properties.Item(20).Value)
                Else
                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = MyMdxItem.Parent.Cube.MeasureFormatFromUniqueName_CellSetStart(MyMdxItem.Parent.DefaultMeasure.UniqueName, "")
                End If
            End If

        End Sub

        '---mvar-Parse mymdxitem is of type QueryDesigner 
        Protected Overrides Sub ParseQuery(ByRef MyMdxItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, ByVal MyMdxcommand As String)
            ' The designer overload has no WITH merge: the result is parsed straight from the
            ' supplied command, and only the default measure is attached.
            mvarQueryTableResult = Nothing

            If MyMdxItem Is Nothing Then
                Return
            End If
            ' Only a Nothing command clears the existing table result and empties the grid. An
            ' empty or whitespace command returns without touching either, leaving the grid
            ' showing its earlier contents.
            If MyMdxcommand Is Nothing Then
                ClearQueryTableResultIfAny()
                ClearGridQueryControlIfAny()

                Return
            End If
            If MyMdxcommand.Trim.Length <= 0 Then
                Return
            End If
            If MyMdxItem.Cube Is Nothing Then
                Return
            End If

            mvarCurrentCube = MyMdxItem.Cube


            ' Here the cube comes from the designer item, and the default measure below comes from
            ' the item's own DefaultMeasure.
            mvarQueryTableResult = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(mvarCurrentCube, MyMdxcommand, False)

            If Not MyMdxItem.DefaultMeasure Is Nothing Then

                mvarDefaultQueryMeasure = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                mvarDefaultQueryMeasure.MeasureName = MyMdxItem.DefaultMeasure.UniqueName
                mvarDefaultQueryMeasure.MeasureCaption = MyMdxItem.DefaultMeasure.Name

                CType(mvarQueryTableResult, QueryContext.QueryTableResult).DefaultQueryMeasure = mvarDefaultQueryMeasure

                ' The format string source follows the same server-type rule as the other
                ' overloads, using the designer item's cube for the lookup.
                If Not (CType(MyMdxItem, Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2000_Analysis_Services OrElse _
                    CType(MyMdxItem, Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2000_Analysis_Services_DM OrElse _
                     CType(MyMdxItem, Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MS_SQL_Server_2000_Proclarity_For_XML OrElse _
                      CType(MyMdxItem, Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase).Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2005_Analysis_Services_DM) Then

                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = CStr(MyMdxItem.Cube.MeasureAboutFromUniqueName_CellSetStart(MyMdxItem.DefaultMeasure.UniqueName, "").Properties.Item(20).Value)
                Else
                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = MyMdxItem.Cube.MeasureFormatFromUniqueName_CellSetStart(MyMdxItem.DefaultMeasure.UniqueName, "")
                End If
            End If
        End Sub
        ''' <summary>
        ''' Calls CleanupALL on QueryTableResult when it is set. Any exception is swallowed, so
        ''' clearing never interrupts the designer overload's early return.
        ''' </summary>
        Private Sub ClearQueryTableResultIfAny()
            Try
                If Not QueryTableResult Is Nothing Then
                    QueryTableResult.CleanupALL()
                End If
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' BeginUpdate and EndUpdate bracket the two count changes, so the C1FlexGrid repaints once
        ''' after rows and columns are both set to zero. Exceptions are swallowed.
        ''' </summary>
        Private Sub ClearGridQueryControlIfAny()
            Try
                If Not Me.GridQueryControl Is Nothing Then
                    GridQueryControl.BeginUpdate()
                    GridQueryControl.Rows.Count = 0
                    GridQueryControl.Cols.Count = 0
                    GridQueryControl.EndUpdate()
                End If
            Catch ex As Exception

            End Try

        End Sub

        '---mvar-Parse mymdxitem is of type QueryEditor 
        Protected Overrides Sub ParseQuery(ByRef MyMdxItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, ByRef MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet)
            ' For an editor item, the command and cube both come from the editor. No WITH merge is
            ' done, and default-measure setup is handed to the shared helper below.
            mvarQueryTableResult = Nothing
            Dim MyMdxcommand As String = ""
            If MyMdxItem Is Nothing Then
                Return
            End If
            If MyMdxItem.MdxCommand Is Nothing Then
                Return
            End If
            If MyMdxItem.MdxCommand.Trim.Length <= 0 Then
                Return
            End If

            If MyMdxItem.Cube Is Nothing Then
                Return
            End If

            MyMdxcommand = MyMdxItem.MdxCommand
            mvarCurrentCube = MyMdxItem.Cube

            ' The result must exist before the helper runs, because the helper assigns
            ' DefaultQueryMeasure on mvarQueryTableResult.
            mvarQueryTableResult = New QueryContext.QueryTableResult(mvarCurrentCube, MyMdxcommand, False)

            IfDeafultMeasureIsNothing_Cube_QueryEditor(MyMdxItem)
        End Sub
        ''' <summary>
        ''' Despite its name, the helper acts only when DefaultMeasure is set. It replaces
        ''' mvarDefaultQueryMeasure, attaches it to the current result, and sets FormatString by the
        ''' same server-type rule, using the editor's own cube.
        ''' </summary>
        Private Sub IfDeafultMeasureIsNothing_Cube_QueryEditor(ByVal mymdxitem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
            If Not mymdxitem.DefaultMeasure Is Nothing Then

                mvarDefaultQueryMeasure = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                mvarDefaultQueryMeasure.MeasureName = mymdxitem.DefaultMeasure.UniqueName
                mvarDefaultQueryMeasure.MeasureCaption = mymdxitem.DefaultMeasure.Name

                CType(mvarQueryTableResult, QueryContext.QueryTableResult).DefaultQueryMeasure = mvarDefaultQueryMeasure

                If Not (CType(mymdxitem, QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2000_Analysis_Services OrElse _
                    CType(mymdxitem, QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2000_Analysis_Services_DM OrElse _
                     CType(mymdxitem, QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MS_SQL_Server_2000_Proclarity_For_XML OrElse _
                      CType(mymdxitem, QueryBase).Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2005_Analysis_Services_DM) Then

                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = CStr(mymdxitem.Cube.MeasureAboutFromUniqueName_CellSetStart(mymdxitem.DefaultMeasure.UniqueName, "").Properties.Item(20).Value)
                Else
                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = mymdxitem.Cube.MeasureFormatFromUniqueName_CellSetStart(mymdxitem.DefaultMeasure.UniqueName, "")


                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs the same checks and construction as the two-argument editor overload above, then
        ''' uses the same helper for the default measure.
        ''' </summary>
        Protected Overrides Sub ParseQuery(ByRef MyMdxItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, ByRef MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet, ByRef MyServerParameters As Connectors.MSOlap80.AdomdInterop.Server.Parameters)
            mvarQueryTableResult = Nothing
            Dim MyMdxcommand As String = ""
            If MyMdxItem Is Nothing Then
                Return
            End If
            If MyMdxItem.MdxCommand Is Nothing Then
                Return
            End If
            If MyMdxItem.MdxCommand.Trim.Length <= 0 Then
                Return
            End If
            If MyMdxItem.Cube Is Nothing Then
                Return
            End If
            MyMdxcommand = MyMdxItem.MdxCommand
            mvarCurrentCube = MyMdxItem.Cube

            ' The unqualified QueryTableResult type used here resolves through the imported
            ' QueryContext namespace, the same type the other overloads name in full.
            mvarQueryTableResult = New QueryTableResult(mvarCurrentCube, MyMdxcommand, False)
            IfDeafultMeasureIsNothing_Cube_QueryEditor(MyMdxItem)
        End Sub

        ''' <summary>
        ''' An editor overload without a cell set. It validates and builds the result like the
        ''' others, then sets up the default measure in two stages.
        ''' </summary>
        Protected Overrides Sub ParseQuery(ByRef MyMdxItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
            mvarQueryTableResult = Nothing
            Dim MyMdxcommand As String = ""
            If MyMdxItem Is Nothing Then
                Return
            End If
            If MyMdxItem.MdxCommand Is Nothing Then
                Return
            End If
            If MyMdxItem.MdxCommand.Trim.Length <= 0 Then
                Return
            End If
            If MyMdxItem.Cube Is Nothing Then
                Return
            End If
            MyMdxcommand = MyMdxItem.MdxCommand
            mvarCurrentCube = MyMdxItem.Cube


            mvarQueryTableResult = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(mvarCurrentCube, MyMdxcommand, False)

            ' When the editor has no default measure, neither the QueryMeasure nor the format
            ' string is set, and mvarDefaultQueryMeasure keeps whatever an earlier parse left in
            ' it.
            If Not MyMdxItem.DefaultMeasure Is Nothing Then

                mvarDefaultQueryMeasure = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                mvarDefaultQueryMeasure.MeasureName = MyMdxItem.DefaultMeasure.UniqueName
                mvarDefaultQueryMeasure.MeasureCaption = MyMdxItem.DefaultMeasure.Name

                CType(mvarQueryTableResult, QueryContext.QueryTableResult).DefaultQueryMeasure = mvarDefaultQueryMeasure
                ' The helper builds a fresh QueryMeasure from the same DefaultMeasure and assigns
                ' it again, so the object created just above is replaced. FormatString is set only
                ' on the helper's object.
                IfDeafultMeasureIsNothing_Cube_Solutions_QueryEditor(MyMdxItem)

            End If
        End Sub

        ''' <summary>
        ''' The body matches IfDeafultMeasureIsNothing_Cube_QueryEditor. It acts only when
        ''' DefaultMeasure is set, needs mvarQueryTableResult to be non-Nothing, and chooses the
        ''' format source by server type: the property at index 20 for unlisted servers, otherwise
        ''' MeasureFormatFromUniqueName_CellSetStart.
        ''' </summary>
        Private Sub IfDeafultMeasureIsNothing_Cube_Solutions_QueryEditor(ByVal mymdxitem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
            If Not mymdxitem.DefaultMeasure Is Nothing Then

                mvarDefaultQueryMeasure = New Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                mvarDefaultQueryMeasure.MeasureName = mymdxitem.DefaultMeasure.UniqueName
                mvarDefaultQueryMeasure.MeasureCaption = mymdxitem.DefaultMeasure.Name

                CType(mvarQueryTableResult, QueryContext.QueryTableResult).DefaultQueryMeasure = mvarDefaultQueryMeasure

                If Not (CType(mymdxitem, QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2000_Analysis_Services OrElse _
                    CType(mymdxitem, QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2000_Analysis_Services_DM OrElse _
                     CType(mymdxitem, QueryBase).Server.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MS_SQL_Server_2000_Proclarity_For_XML OrElse _
                      CType(mymdxitem, QueryBase).Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_2005_Analysis_Services_DM) Then

                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = CStr(mymdxitem.Cube.MeasureAboutFromUniqueName_CellSetStart(mymdxitem.DefaultMeasure.UniqueName, "").Properties.Item(20).Value)
                Else
                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = mymdxitem.Cube.MeasureFormatFromUniqueName_CellSetStart(mymdxitem.DefaultMeasure.UniqueName, "")
                End If
            End If
        End Sub

#End Region 'mvar-Parse mymdxitem is of type QueryEditor 


    End Class '***** End of CubePlayerTableSource *****

End Namespace '***** End of GarroTix.Controls.MSOlap80.InteropAdomd *****
