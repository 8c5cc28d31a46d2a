' Handles the dashboard form's menu actions: switching DA mode on every dashboard data source,
' pasting a copied panel, refresh, new window, notes, report export, and the paste-special
' variants that put a clipboard member into the current panel's query as a full replacement, a
' column, a row or a filter. Most handlers work on mvarCurrentPanelSource and check its query
' result and cell set before touching them. They then hand new MDX to its QueryDashBoardPanel
' through Paste, re-run the query and call OnObjectChanged. Paste-special MDX is built as
' fragments joined with "|", and GetWithMdx merges the WITH members of the clipboard member and
' the current result.
Imports GarroTix.Utility

Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions


Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDashBoardSource
    Inherits FormQueryMultiResultsSource

#Region "Protected Members"
#End Region


    ''' <summary>
    ''' Walks every SmartPanelViewer in MainPanelGroup.SmartPanelGroups and every SmartPanel inside
    ''' each one. For each panel whose first control is a CubePlayerDashboardDataSource, it applies
    ''' the DAmode flag to that panel's results table source. It returns early when there is no
    ''' current panel, no panel group, or an empty group list.
    ''' </summary>
    Public Overridable Sub OnMenuDashboardDAmode(ByVal sender As Object, ByVal e As EventArgs, ByVal DAmode As Boolean)
        If mvarCurrentPanelSource Is Nothing Then Exit Sub
        If mvarCurrentPanelSource.QueryDashBoardPanel Is Nothing Then Exit Sub
        If mvarCurrentPanelSource.QueryDashBoardPanel Is Nothing Then Exit Sub

        Try
            If MainPanelGroup Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub
            ' The localization culture is set before the loop, so resources used while the sources
            ' update follow the form's culture.
            If Not mvarCulture Is Nothing Then My.Resources.CubePlayerLocalization.Culture = mvarCulture

            Dim bMode As Boolean = False

            For Each panelViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer In MainPanelGroup.SmartPanelGroups
                If panelViewer.SmartPanels.Count > 0 Then
                    For Each panel As GarroTix.Controls.SmartPanel.SmartPanel In panelViewer.SmartPanels
                        If panel.Controls.Count > 0 Then
                            ' GetType Is compares exact types, so a control derived from
                            ' CubePlayerDashboardDataSource is not matched, and only Controls(0)
                            ' of each panel is examined.
                            If panel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                                Dim MyDataSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource = panel.Controls(0)
                                If Not MyDataSource.CubePlayerResultsTableSource Is Nothing Then

                                    ' The flag is written both to the IsItDAmode property and to
                                    ' the table style under the key "bIsItDAmode", so both agree
                                    ' after the pass.
                                    MyDataSource.CubePlayerResultsTableSource.IsItDAmode = DAmode

                                    bMode = MyDataSource.CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("bIsItDAmode")
                                    MyDataSource.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("bIsItDAmode", DAmode)
                                End If
                            End If
                        End If
                    Next
                End If

            Next

        Catch ex As Exception
            ' One exception ends the whole walk, so panels after the failing one keep their old
            ' mode.
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Acts only when the copy menu's Tag holds exactly a QueryDashBoardPanel. It passes that
    ''' panel, together with mvarCopyMdx and mvarIsExceptionDefined, to the current panel's Paste,
    ''' and then re-runs the query.
    ''' </summary>
    Public Overrides Sub OnMenuPaste(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If mvarCurrentPanelSource Is Nothing Then Exit Sub
            If mvarMenuCopy.Tag Is Nothing Then Exit Sub
            If Not (mvarMenuCopy.Tag.GetType Is GetType(QueryDashBoardPanel)) Then Exit Sub
            ' Every measure style of the current result is cleared before the paste, so measures
            ' start with an empty Style.
            If Not (mvarCurrentPanelSource.QueryTableResult Is Nothing) Then
                For Each M As QueryMeasure In mvarCurrentPanelSource.QueryTableResult.QueryMeasures
                    M.Style = ""
                Next
            End If

            mvarCurrentPanelSource.QueryDashBoardPanel.Paste(CType(mvarMenuCopy.Tag, QueryDashBoardPanel), mvarCopyMdx, mvarIsExceptionDefined)


            ' Query execution has its own Try, so an error while running the pasted query is
            ' swallowed and OnObjectChanged is still called.
            Try
                Dim bParameterized As Boolean = False
                Dim ParameterizedMdx As String = String.Empty
                ' A panel with at least one query parameter takes the parameterized path. For
                ' example, with two parameters, GetQueryParameterisedMdx builds the command and
                ' ExecuteWithParameters runs it. With zero parameters or a Nothing collection,
                ' ExecuteQuery runs instead.
                If Not (mvarCurrentPanelSource.QueryDashBoardPanel.QueryParameters Is Nothing) Then
                    If mvarCurrentPanelSource.QueryDashBoardPanel.QueryParameters.Count > 0 Then
                        bParameterized = True
                        ParameterizedMdx = GetQueryParameterisedMdx(mvarCurrentPanelSource.QueryDashBoardPanel)
                    End If
                End If
                If bParameterized Then
                    ' An empty parameterized string leaves the panel's previous
                    ' ParemeterisedMdxCommand in place, but ExecuteWithParameters still runs.
                    If Not ParameterizedMdx.Equals(String.Empty) Then mvarCurrentPanelSource.QueryDashBoardPanel.ParemeterisedMdxCommand = ParameterizedMdx
                    mvarCurrentPanelSource.ExecuteWithParameters()
                Else
                    mvarCurrentPanelSource.ExecuteQuery()
                End If
            Catch ex As Exception

            End Try

            Me.OnObjectChanged()
        Catch ex As Exception
            ' Errors raised before or during Paste go to Ostalo.E, and OnObjectChanged is skipped.
            Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Overrides the base handler with an empty body, so Properties does nothing on this form.
    ''' </summary>
    Public Overrides Sub OnMenuProperties(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

#Region "Menu Handling"
    ''' <summary>
    ''' Refresh works on the form's own CubePlayerResultsTableSource, not on the current panel. It
    ''' runs only when the cell set has exactly two axes, so a one-axis or three-axis result is left
    ''' as it is.
    ''' </summary>
    Public Overrides Sub OnMenuRefresh(ByVal sender As Object, ByVal e As EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Exit Sub
        If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
        If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
        If Not (CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count = 2) Then Exit Sub

        CubePlayerResultsTableSource.OnRefresh()
    End Sub

    ''' <summary>
    ''' Opens a new window for the solution that GetSolution returns for this form.
    ''' </summary>
    Public Overrides Sub OnMenuNewWindow(ByVal sender As Object, ByVal e As EventArgs)
        CreateNewWindow(Me.GetSolution)

    End Sub

    ''' <summary>
    ''' Forwards the original sender and arguments to the form's results table source.
    ''' </summary>
    Public Overridable Sub OnNotes(ByVal sender As Object, ByVal e As EventArgs)
        CubePlayerResultsTableSource.OnShowNotes(sender, e)

    End Sub

    Public Overrides Sub OnMenuAddtoDocumentGenerator(ByVal sender As Object, ByVal e As EventArgs)
        AddtoDocumentGenerator()
    End Sub

    ''' <summary>
    ''' Static-report export needs a current panel and passes that panel to the generator.
    ''' </summary>
    Public Overrides Sub OnMenuAddToStaticReport(ByVal sender As Object, ByVal e As EventArgs)
        If mvarCurrentPanelSource Is Nothing Then Exit Sub
        AddtoStaticReportGenerator(mvarCurrentPanelSource)
    End Sub
#End Region

#Region "Paste Special"

    ''' <summary>
    ''' Replaces the panel's query with the clipboard member's own MdxCommand through the
    ''' one-argument Paste overload. Unlike the column, row and filter variants, it does not need an
    ''' existing cell set.
    ''' </summary>
    Protected Sub OnMenuPasteSpecialComplete(ByVal sender As Object, ByVal e As EventArgs) Handles mvarMenuPasteSpecialComplete.Click
        If mvarQueryClipBoardMember Is Nothing Then Exit Sub
        If mvarQueryClipBoardMember.MdxCommand = "" Then Exit Sub
        If mvarCurrentPanelSource Is Nothing Then Exit Sub

        mvarCurrentPanelSource.QueryDashBoardPanel.Paste(mvarQueryClipBoardMember)
        mvarCurrentPanelSource.ExecuteQuery()
        Me.OnObjectChanged()
    End Sub

    ''' <summary>
    ''' Column and row insertion need an executed result with a cell set, because the new MDX is
    ''' derived from the current axes.
    ''' </summary>
    Protected Sub OnMenuPasteSpecialColumn(ByVal sender As Object, ByVal e As EventArgs) Handles mvarMenuPasteSpecialColumn.Click
        If mvarCurrentPanelSource Is Nothing Then Exit Sub
        If mvarCurrentPanelSource.QueryTableResult Is Nothing Then Exit Sub
        If mvarCurrentPanelSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
        If mvarQueryClipBoardMember Is Nothing Then Exit Sub

        PasteOnColumnAxis()
    End Sub

    Protected Sub OnMenuPasteSpecialRow(ByVal sender As Object, ByVal e As EventArgs) Handles mvarMenuPasteSpecialRow.Click
        If mvarCurrentPanelSource Is Nothing Then Exit Sub
        If mvarCurrentPanelSource.QueryTableResult Is Nothing Then Exit Sub
        If mvarCurrentPanelSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
        If mvarQueryClipBoardMember Is Nothing Then Exit Sub

        PasteOnRowAxis()
    End Sub

    ''' <summary>
    ''' Builds a new query that keeps the current axes and cube, merges the WITH sections, and
    ''' places the clipboard member in a WHERE clause produced by GetWhereClause.
    ''' </summary>
    Protected Sub OnMenuPasteSpecialFilter(ByVal sender As Object, ByVal e As EventArgs) Handles mvarMenuPasteSpecialFilter.Click
        If mvarCurrentPanelSource Is Nothing Then Exit Sub
        If mvarCurrentPanelSource.QueryTableResult Is Nothing Then Exit Sub
        If mvarCurrentPanelSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
        If mvarQueryClipBoardMember Is Nothing Then Exit Sub


        Dim viewSetupMdx As String = ""
        Dim pastemdx As String = ""

        Dim myWithClause As String = ""
        Dim myWhereClause As String = ""

        Try

            'add the with clause
            If mvarCurrentPanelSource.QueryTableResult.WithClause <> "" Then
                myWithClause = mvarCurrentPanelSource.QueryTableResult.WithClause
            End If

            ' With an existing WITH clause and clipboard WITH members, GetWithMdx merges both.
            ' With no existing clause, only the clipboard's members are used. When the clipboard
            ' has none, the existing clause is kept unchanged. When neither has any, no WITH
            ' section is written.
            If myWithClause <> "" Then
                If mvarQueryClipBoardMember.WithMembers.Count > 0 Then

                    myWithClause = GetWithMdx(mvarQueryClipBoardMember, mvarCurrentPanelSource.QueryTableResult)
                End If
            Else
                If mvarQueryClipBoardMember.WithMembers.Count > 0 Then
                    myWithClause = GetWithMdx(mvarQueryClipBoardMember)
                End If
            End If

            If myWithClause <> "" Then
                viewSetupMdx &= "WITH|" & myWithClause & "|"
            End If

            'add the select clause
            viewSetupMdx &= "SELECT|"

            ' Axis 0 always comes from QueryAxisObjects(0), and axis 1 is added only when there is
            ' more than one axis object. A three-axis result therefore produces a SELECT with only
            ' AXIS(0) and AXIS(1).
            viewSetupMdx &= mvarCurrentPanelSource.QueryTableResult.QueryAxisObjects(0).AxisClause & "|"

            viewSetupMdx &= "ON AXIS(0)|"


            If mvarCurrentPanelSource.QueryTableResult.QueryAxisObjects.Count > 1 Then
                viewSetupMdx &= ",|"
                viewSetupMdx &= mvarCurrentPanelSource.QueryTableResult.QueryAxisObjects(1).AxisClause & "|"

                viewSetupMdx &= "ON AXIS(1)|"
            End If

            'add the cube name
            viewSetupMdx &= "FROM|"

            viewSetupMdx &= mvarCurrentPanelSource.QueryTableResult.CubeName & "|"


            'add the where clause

            myWhereClause = mvarCurrentPanelSource.CubePlayerResultsTableSource.GetWhereClause(mvarQueryClipBoardMember)

            ' The WHERE section, wrapped in parentheses, is added only when GetWhereClause returns
            ' text.
            If myWhereClause <> "" Then
                viewSetupMdx &= "WHERE|"
                viewSetupMdx &= "(|" & myWhereClause

                viewSetupMdx &= "|)"
            End If

            ' The "|"-joined fragments are passed through OptimizeMdxCommand before use.
            viewSetupMdx = CommonRoutines.OptimizeMdxCommand(viewSetupMdx)

        Catch ex As Exception
            ' Any error during assembly empties the MDX, so nothing is pasted or executed.
            viewSetupMdx = ""
        End Try

        If viewSetupMdx <> "" Then
            mvarCurrentPanelSource.QueryDashBoardPanel.Paste(mvarQueryClipBoardMember, viewSetupMdx)
            mvarCurrentPanelSource.ExecuteQuery(True, mvarQueryClipBoardMember)
            Me.OnObjectChanged()
        End If
    End Sub

    ''' <summary>
    ''' Collects the clipboard member's WITH members and finds the one whose UniqueName matches the
    ''' member's own, ignoring case. It removes the other WITH members from the clipboard member
    ''' itself and adds the current result's WITH members. It returns every remaining expression as
    ''' " expr|". For example, with own member A whose expression uses B but not C, C is dropped and
    ''' the result is " exprA| exprB|".
    ''' </summary>
    Private Function GetWithMdx(ByRef MyQueryClipBoardMember As QueryClipBoardMember, Optional ByRef MyQueryTableResult As QueryTableResult = Nothing) As String
        Dim strReturn As String = ""

        Dim i As Integer
        Dim withMember As QueryWithMember
        Dim myMembers As CPStrings
        Dim myExpression As String = ""


        If MyQueryClipBoardMember Is Nothing Then Return strReturn
        If MyQueryClipBoardMember.WithMembers Is Nothing Then Return strReturn
        If MyQueryClipBoardMember.WithMembers.Count <= 0 Then Return strReturn

        Try
            For Each withMember In MyQueryClipBoardMember.WithMembers
                strReturn &= " " & withMember.Expression & "|"
            Next

            myMembers = New CPStrings

            For i = 0 To MyQueryClipBoardMember.WithMembers.Count - 1
                If Not MyQueryClipBoardMember.WithMembers(i).UniqueName.ToUpper.Equals(MyQueryClipBoardMember.UniqueName.ToUpper) Then
                    myMembers.Add(MyQueryClipBoardMember.WithMembers(i).UniqueName)
                Else
                    ' When no WITH member matches the member's own name, myExpression stays empty.
                    ' Contains then fails for every non-empty name, so all the other WITH members
                    ' are removed.
                    myExpression = MyQueryClipBoardMember.WithMembers(i).Expression
                End If
            Next


            ' Drops clipboard WITH members whose unique name does not appear in the pasted
            ' member's own expression. Contains is case-sensitive, unlike the ToUpper match above.
            For i = 0 To myMembers.Count - 1
                If Not myExpression.Contains(myMembers(i)) Then
                    If Not (MyQueryClipBoardMember.WithMembers(myMembers(i)) Is Nothing) Then MyQueryClipBoardMember.WithMembers.Remove(MyQueryClipBoardMember.WithMembers(myMembers(i)))
                End If
            Next


            If Not (MyQueryTableResult Is Nothing) Then
                If MyQueryTableResult.WithClause <> "" Then
                    ' ExtractWithMembers fills QueryWithMembers from the result's WithClause, and
                    ' the loop below reads that list.
                    MyQueryTableResult.ExtractWithMembers()

                    If MyQueryTableResult.QueryWithMembers.Count > 0 Then

                        For Each withMember In MyQueryTableResult.QueryWithMembers
                            MyQueryClipBoardMember.WithMembers.Add(withMember, True)
                        Next

                    End If
                End If
            End If

            ' The string is rebuilt from the list after the removals and additions, so it replaces
            ' the first-pass text built above.
            If MyQueryClipBoardMember.WithMembers.Count > 0 Then
                strReturn = ""
                For Each withMember In MyQueryClipBoardMember.WithMembers
                    strReturn &= " " & withMember.Expression & "|"
                Next
            End If

        Catch ex As Exception

        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Marks the clipboard member for the column axis and joins its WITH expressions. Explicit
    ''' Members are joined with ",|" (for example "[X],|[Y]") and inserted next to the existing
    ''' column dimensions. Without explicit Members, the member's UniqueName is added as a whole
    ''' dimension through GetAddDimensionMdx.
    ''' </summary>
    Protected Overridable Sub PasteOnColumnAxis()
        Dim strMdx As String = ""
        Dim strReturn As String = ""
        Dim strWithMembers As String = ""

        Dim myDimensionMembers As CPStrings = New CPStrings

        ' TableAxisIndex stays set on the clipboard member, which is then passed to both Paste and
        ' ExecuteQuery.
        mvarQueryClipBoardMember.TableAxisIndex = TableAxisIndexEnum.ColumnAxis

        If mvarQueryClipBoardMember.WithMembers.Count > 0 Then
            Dim withMember As QueryWithMember

            For Each withMember In mvarQueryClipBoardMember.WithMembers
                strWithMembers &= " " & withMember.Expression & "|"
            Next
        End If

        If mvarQueryClipBoardMember.Members.Count > 0 Then
            For i As Integer = 0 To mvarQueryClipBoardMember.Members.Count - 1
                If strMdx <> "" Then strMdx &= ",|"
                strMdx &= mvarQueryClipBoardMember.Members(i)
            Next

            mvarCurrentPanelSource.QueryTableResult.ExtractColumnDimensions(myDimensionMembers, True)
            strReturn = mvarCurrentPanelSource.QueryTableResult.GetInsertDimensionMdx(mvarQueryClipBoardMember.Level.Heirarchy, myDimensionMembers, strMdx, strWithMembers, TableAxisIndexEnum.ColumnAxis, , True)
        Else
            strMdx = mvarQueryClipBoardMember.UniqueName

            strReturn = mvarCurrentPanelSource.QueryTableResult.GetAddDimensionMdx(mvarQueryClipBoardMember.Level.Heirarchy, strMdx, strWithMembers, TableAxisIndexEnum.ColumnAxis)
        End If

        ' An empty MDX string from the query result means nothing is pasted, executed or reported
        ' as changed.
        If strReturn <> "" Then
            mvarCurrentPanelSource.QueryDashBoardPanel.Paste(mvarQueryClipBoardMember, strReturn)
            mvarCurrentPanelSource.ExecuteQuery(True, mvarQueryClipBoardMember)
            Me.OnObjectChanged()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors PasteOnColumnAxis and differs only in RowAxis and in reading the existing dimensions
    ''' with ExtractRowDimensions, so a change to one usually belongs in the other.
    ''' </summary>
    Protected Overridable Sub PasteOnRowAxis()
        Dim strMdx As String = ""
        Dim strReturn As String = ""
        Dim strWithMembers As String = ""


        Dim myDimensionMembers As CPStrings = New CPStrings

        mvarQueryClipBoardMember.TableAxisIndex = TableAxisIndexEnum.RowAxis

        If mvarQueryClipBoardMember.WithMembers.Count > 0 Then
            Dim withMember As QueryWithMember

            For Each withMember In mvarQueryClipBoardMember.WithMembers
                strWithMembers &= " " & withMember.Expression & "|"
            Next
        End If

        If mvarQueryClipBoardMember.Members.Count > 0 Then
            For i As Integer = 0 To mvarQueryClipBoardMember.Members.Count - 1
                If strMdx <> "" Then strMdx &= ",|"
                strMdx &= mvarQueryClipBoardMember.Members(i)
            Next

            mvarCurrentPanelSource.QueryTableResult.ExtractRowDimensions(myDimensionMembers, True)
            strReturn = mvarCurrentPanelSource.QueryTableResult.GetInsertDimensionMdx(mvarQueryClipBoardMember.Level.Heirarchy, myDimensionMembers, strMdx, strWithMembers, TableAxisIndexEnum.RowAxis, , True)
        Else
            strMdx = mvarQueryClipBoardMember.UniqueName

            strReturn = mvarCurrentPanelSource.QueryTableResult.GetAddDimensionMdx(mvarQueryClipBoardMember.Level.Heirarchy, strMdx, strWithMembers, TableAxisIndexEnum.RowAxis)
        End If

        If strReturn <> "" Then
            mvarCurrentPanelSource.QueryDashBoardPanel.Paste(mvarQueryClipBoardMember, strReturn)
            mvarCurrentPanelSource.ExecuteQuery(True, mvarQueryClipBoardMember)
            Me.OnObjectChanged()
        End If
    End Sub
#End Region

End Class

End Namespace
