' Turns a member picked from a context menu into a slicer filter on the table's MDX query. With no
' menu item, it reruns the query from the dashboard panel's original clauses instead. It also
' rebuilds the query with one filter and its calculated member taken out. Each path builds an MDX
' string whose tokens are separated by "|" and passes it through
' CommonRoutines.OptimizeMdxCommand. It then appends any CELL PROPERTIES clause and hands the text
' to ExecuteInternalQuery. The add and reset paths share QueryTableResult and mvarCurrentCube, and
' both first overwrite its WHERE and WITH clauses with the originals held by the dashboard data
' source in Tag.
#Region " Imports "

#Region " System Imports "

Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Data.SqlTypes
Imports System.Xml.Serialization

#End Region

#Region " Dundas Imports "

#End Region

#Region " C1 Imports "

Imports C1.C1Preview
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable

#End Region

#Region " Ribbon Imports "

Imports C1.Win.C1Ribbon

#End Region

#Region " GarroTix Imports "

Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.WinForms
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

#End Region

#Region " MS Olap Imports "

Imports Microsoft.AnalysisServices

#End Region

#End Region

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region " Shared Variables For Table Operations "
#End Region

    ''' <summary>
    ''' Adds a filter for the member behind a clicked menu item by driving a selection dialog in
    ''' code, then merging its result into the current query. CurrentPanelName and CurrentGroupName
    ''' are used only in the error messages shown when the member's hierarchy is rejected.
    ''' </summary>
    Public Sub UseAsFilter_OnAddFilter(ByVal MySender As Object, ByVal e As System.EventArgs, ByVal CurrentPanelName As String, ByVal CurrentGroupName As String)

        ' A Nothing sender means no member was picked, so the query is rerun from the panel's
        ' original clauses instead.
        If (MySender Is Nothing) Then

            Call UseAsFilter_BaseQuery(MySender, e)


        Else
            ' The comparison is on the exact type, so subclasses of ToolStripMenuItem are ignored
            ' just like any other sender.
            If MySender.GetType IsNot GetType(ToolStripMenuItem) Then
                Return
            End If

            Dim senderAsItem As ToolStripMenuItem = CType(MySender, ToolStripMenuItem)
            If senderAsItem Is Nothing Then
                Return
            End If

            If senderAsItem.Tag Is Nothing Then Return

            Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing

            ' Tag may hold a parser member wrapper or a plain ADOMD member. Any other Tag type
            ' leaves MyMember Nothing, and the method returns at the check below.
            Select Case True
                Case senderAsItem.Tag.GetType Is GetType(QueryTableParserMember)
                    MyMember = (CType(senderAsItem.Tag, QueryTableParserMember)).Member


                Case senderAsItem.Tag.GetType Is GetType(AdomdClient.Member)
                    MyMember = CType(senderAsItem.Tag, AdomdClient.Member)

            End Select

            Dim strLevelUniqueName As String = ""

            Dim strMdxCommand As String = ""
            Dim strMdxCommandWhereFilter As String = ""
            Dim strCaption As String = ""


            If (MyMember Is Nothing) Then Return

            If (QueryTableResult Is Nothing) Then Return
            If (mvarCurrentCube Is Nothing) Then Return
            If (QueryTableResult.CellSet Is Nothing) Then Return

            Dim CurentLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
            ' The level is found from the member's level name in the current cube. An unknown name
            ' gives Nothing and the method stops.
            CurentLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)

            If (CurentLevel Is Nothing) Then
                Return
            End If

            ' When the rows check fails for the member's hierarchy, an error names the hierarchy,
            ' the ROWS axis, the group and the panel, and the method stops before any dialog is
            ' created.
            If Not Me.CheckPanelHierarchiesRows(Nothing, CurentLevel.Heirarchy) Then
                Dim strInfoRow = ""
                strInfoRow += My.Resources.CubePlayerLocalization.Z0037_DBAmode & ":"
                strInfoRow += vbNewLine & vbNewLine
                strInfoRow += CurentLevel.HierarchyUniqueName
                strInfoRow += vbNewLine & vbNewLine

                strInfoRow += My.Resources.CubePlayerLocalization.Z0037_DBAmode_1 & " (" & My.Resources.CubePlayerLocalization.Z0037_DBAmode_ROWS & ") " & My.Resources.CubePlayerLocalization.Z0037_DBAmode_2 & ":"
                strInfoRow += vbNewLine & vbNewLine
                strInfoRow += My.Resources.CubePlayerLocalization.Z0037_DAmode_GroupName1 & " > " & CurrentGroupName & _
                              "          " & My.Resources.CubePlayerLocalization.Z0037_DAmode_PanelName & " > " & CurrentPanelName
                MessageBox.Show(strInfoRow, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If


            ' This is the same guard for the columns axis, reached only after the rows check has
            ' passed.
            If Not Me.CheckPanelHierarchiesCols(Nothing, CurentLevel.Heirarchy) Then
                Dim strInfo = ""
                strInfo += My.Resources.CubePlayerLocalization.Z0037_DBAmode & ":"
                strInfo += vbNewLine & vbNewLine
                strInfo += CurentLevel.HierarchyUniqueName
                strInfo += vbNewLine & vbNewLine
                strInfo += My.Resources.CubePlayerLocalization.Z0037_DBAmode_1 & " (" & My.Resources.CubePlayerLocalization.Z0037_DBAmode_COLUMNS & ") " & My.Resources.CubePlayerLocalization.Z0037_DBAmode_2 & ":"
                strInfo += vbNewLine & vbNewLine
                strInfo += My.Resources.CubePlayerLocalization.Z0037_DAmode_GroupName1 & " > " & CurrentGroupName & _
                              "          " & My.Resources.CubePlayerLocalization.Z0037_DAmode_PanelName & " > " & CurrentPanelName

                MessageBox.Show(strInfo, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If


            Dim MyCommand As QueryStrings = Nothing
            Dim MyCommand2 As QueryStrings = Nothing
            Dim MyFilterParserObjects As ParserObjects = Nothing
            Dim FilterHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
            Dim MyTableAxisIndex As TableAxisIndexEnum

            ' The current axis definitions are read into two QueryStrings that seed the dialog's
            ' state.
            QueryTableResult.GetDimensions(MyCommand, MyCommand2)

            ' The dialog is never shown to the user. It is filled in code, given the member and
            ' level, and then confirmed by calling its OK handler directly.
            Dim mdFilters As New DialogSelectDimension(mvarCurrentCube, True)

            mdFilters.TreeViewDimensions.ImageList = ImageList16Olap
            mdFilters.TreeViewControl.ImageList = ImageList16Olap
            mdFilters.TreeViewLevel.ImageList = ImageList16Olap

            'Other Images
            mdFilters.ImageList16 = ImageList16
            mdFilters.ImageList16Olap = ImageList16Olap

            mdFilters.InitialiseControlState(MyCommand, MyCommand2)
            ' Existing filter members are loaded into the dialog only when the query already has a
            ' WHERE clause.
            If QueryTableResult.WhereClause <> "" Then
                mdFilters.InitialiseFilterMembers(QueryTableResult.CellSet.FilterAxis)
            End If


            ' A WHERE clause with no matching filter axis only raises an information message;
            ' processing carries on.
            If (QueryTableResult.WhereClause <> "" AndAlso QueryTableResult.FilterAxis Is Nothing) Then
                Dim strInfo As String = My.Resources.CubePlayerLocalization.Z0032_FILTER_AXIS_NO_DEF & "," & vbCrLf & My.Resources.CubePlayerLocalization.Z0032_FILTER_AXIS_NO_DEF_1 & ":" & vbCrLf & vbCrLf & QueryTableResult.WhereClause
                MessageBox.Show(strInfo, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            mdFilters.MojMember = MyMember

            mdFilters.AddFilter(CurentLevel)
            ' New filter is always EQUAL
            mdFilters.OnButtonOkClick_External(Me, Nothing)
            ' When DialogOk is false, strLevelUniqueName stays empty and MyFilterParserObjects
            ' stays Nothing. Neither branch below then builds a command, so no query runs.
            If (mdFilters.DialogOk) Then
                ' Take the original clauses from the dashboard data source
                Dim MyDashboardSource As CubePlayerDashboardDataSource = Tag
                ' Tag must hold a CubePlayerDashboardDataSource. The clauses are reset to the
                ' panel's originals before GetWhereClause2005 reads QueryTableResult below.
                QueryTableResult.WhereClause = MyDashboardSource.QueryDashBoardPanel.MDXWhereStringOriginal
                QueryTableResult.WithClause = MyDashboardSource.QueryDashBoardPanel.MDXWithStringOriginal

                strLevelUniqueName = mdFilters.MdxCommand
                ' The axis index is fixed to Filter here, so a confirmed dialog always leads into
                ' the filter branch below.
                MyTableAxisIndex = TableAxisIndexEnum.Filter


                strMdxCommandWhereFilter = ""

                If QueryTableResult.WhereClause <> "" Then
                    ' The existing WHERE text is taken from the dialog only when the original
                    ' clause is non-empty. Otherwise it stays empty, and the slicer tuple holds
                    ' just the new filter.
                    strMdxCommandWhereFilter = mdFilters.GetWhereClause2005(QueryTableResult)
                End If

                If MyTableAxisIndex = TableAxisIndexEnum.Filter Then
                    MyFilterParserObjects = mdFilters.FilterParserObjects

                End If

                strCaption = mdFilters.WithMemberExpression
                FilterHierarchy = mdFilters.Heirarchy
            End If
            ' The dialog is closed and disposed whatever the outcome, so everything needed later
            ' was copied into locals above.
            mdFilters.Close()
            mdFilters.Dispose()
            mdFilters = Nothing


            Dim strNewFilter As String = ""

            If MyTableAxisIndex = TableAxisIndexEnum.Filter Then

                ' Without parser objects there is nothing to filter on, and the method returns
                ' without running a query.
                If MyFilterParserObjects Is Nothing Then Return
                If MyFilterParserObjects.Count <= 0 Then Return

                Dim NewFilter As String = ""

                ' ParserDesigner turns the parser objects into a slicer expression and collects
                ' the filter members that need calculated-member definitions.
                Dim ParserDesigner As New ParserDesigner(True, True)
                ParserDesigner.measuresHUN = measuresHUn

                strNewFilter = ParserDesigner.WhereClause(MyFilterParserObjects, False)

                Dim Filters As New ParserFilterMembers

                If ParserDesigner.ParserFilterMembers IsNot Nothing AndAlso _
                   ParserDesigner.ParserFilterMembers.Count > 0 Then

                    For Each mvarFilter As ParserFilterMember In ParserDesigner.ParserFilterMembers
                        Filters.Add(mvarFilter)
                    Next

                End If

                If Filters IsNot Nothing AndAlso Filters.Count > 0 Then

                    ' GetFilterWithCommand writes WITH definitions for the collected members. They
                    ' are placed after any original WITH text.
                    NewFilter = ParserDesigner.GetFilterWithCommand(Filters)

                End If

                ' WITH is written once, followed by the original clause and then the new
                ' definitions, or by the new definitions alone. When both are empty, no WITH
                ' section is written.
                If QueryTableResult.WithClause <> "" Then
                    strMdxCommand &= "WITH|" & QueryTableResult.WithClause & "|"
                    If NewFilter <> "" Then
                        strMdxCommand &= NewFilter & "|"
                    End If
                Else
                    If NewFilter <> "" Then
                        strMdxCommand &= "WITH|" & NewFilter & "|"
                    End If
                End If

                strMdxCommand &= "SELECT|"
                ' With no axis objects the method returns and runs nothing, even though the dialog
                ' was already processed.
                If QueryTableResult.QueryAxisObjects.Count <= 0 Then Return
                strMdxCommand &= QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                strMdxCommand &= "ON AXIS(0)|"
                If QueryTableResult.QueryAxisObjects.Count > 1 Then
                    strMdxCommand &= ",|" & QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                    strMdxCommand &= "ON AXIS(1)|"
                End If
                strMdxCommand &= "FROM|" & QueryTableResult.CubeName & "|"
                ' Example: axes "A0" and "A1", cube "[Sales]", no existing WHERE, new filter "F".
                ' This gives "SELECT|A0|ON AXIS(0)|,|A1|ON AXIS(1)|FROM|[Sales]|WHERE|(|F|)". When
                ' an existing WHERE is present, the two are joined by ",|" inside one tuple.
                If strMdxCommandWhereFilter <> "" Then
                    strMdxCommand &= "WHERE|" & "(|" & strMdxCommandWhereFilter
                    If strNewFilter <> "" Then
                        strMdxCommand &= ",|" & strNewFilter & "|"
                    End If
                    strMdxCommand &= "|)"
                Else
                    If strNewFilter <> "" Then
                        strMdxCommand &= "WHERE|" & "(|" & strNewFilter
                        strMdxCommand &= "|)"
                    End If
                End If

                ' Optimization works on the pipe-delimited text, so the CELL PROPERTIES part is
                ' added afterwards with real line breaks.
                strMdxCommand = CommonRoutines.OptimizeMdxCommand(strMdxCommand)

            Else
                ' This branch builds through GetAddDimensionMdx from the level's hierarchy, the
                ' dialog's MDX and its caption. An empty level name leaves the command empty, so
                ' nothing runs.
                If strLevelUniqueName <> "" Then

                    strMdxCommand = QueryTableResult.GetAddDimensionMdx(CurentLevel.Heirarchy, _
                                                                        strLevelUniqueName, strCaption, _
                                                                        MyTableAxisIndex, False _
                                                                        , 1)

                    strMdxCommand = CommonRoutines.OptimizeMdxCommand(strMdxCommand)

                End If

            End If
            ' Cell properties are appended only to a non-empty command, so an empty command still
            ' skips execution.
            If QueryTableResult.CellPropertiesClause <> "" AndAlso strMdxCommand <> "" Then
                strMdxCommand &= ControlChars.NewLine & ControlChars.NewLine & _
                             "CELL PROPERTIES" & ControlChars.NewLine & QueryTableResult.CellPropertiesClause
            End If
            If strMdxCommand <> "" Then
                ExecuteInternalQuery(strMdxCommand, False)
            End If


        End If

    End Sub



    ''' <summary>
    ''' Reruns the table query with the dashboard panel's original WHERE and WITH clauses, which
    ''' replace whatever clauses the query currently holds.
    ''' </summary>
    Private Sub UseAsFilter_BaseQuery(ByVal MySender As Object, ByVal e As System.EventArgs)

        Dim strLevelUniqueName As String = ""
        Dim strBaseMeasure As String = ""
        Dim strMdxCommand As String = ""
        Dim strMdxCommandWhereFilter As String = ""
        Dim strCaption As String = ""
        Dim strInfo As String

        If (QueryTableResult Is Nothing) Then Return
        If (mvarCurrentCube Is Nothing) Then Return
        If (QueryTableResult.CellSet Is Nothing) Then Return


        Dim MyCommand As QueryStrings = Nothing
        Dim MyCommand2 As QueryStrings = Nothing
        Dim MyFilterParserObjects As ParserObjects = Nothing
        Dim CurentLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

        Dim FilterHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing

        QueryTableResult.GetDimensions(MyCommand, MyCommand2)

        ' The message is checked against the current clause, before it is replaced below.
        If QueryTableResult.WhereClause <> "" AndAlso QueryTableResult.FilterAxis Is Nothing Then
            strInfo = My.Resources.CubePlayerLocalization.Z0032_FILTER_AXIS_NO_DEF & "," & vbCrLf & My.Resources.CubePlayerLocalization.Z0032_FILTER_AXIS_NO_DEF_1 & ":" & vbCrLf & vbCrLf & QueryTableResult.WhereClause
            MessageBox.Show(strInfo, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' Take the original clauses from the dashboard data source
        Dim MyDashboardSource As CubePlayerDashboardDataSource = Tag
        ' Tag must hold a CubePlayerDashboardDataSource. Its original clauses become the query's
        ' clauses before the command is built.
        QueryTableResult.WhereClause = MyDashboardSource.QueryDashBoardPanel.MDXWhereStringOriginal
        QueryTableResult.WithClause = MyDashboardSource.QueryDashBoardPanel.MDXWithStringOriginal


        Dim MyTableAxisIndex2 As TableAxisIndexEnum = TableAxisIndexEnum.Filter
        ' The locals are reused here: strLevelUniqueName carries the original WHERE text and
        ' strMdxCommandWhereFilter the original WITH text. strCaption stays empty, so the slicer
        ' contains only the original WHERE.
        strLevelUniqueName = QueryTableResult.WhereClause
        strMdxCommandWhereFilter = QueryTableResult.WithClause
        strCaption = ""

        If MyTableAxisIndex2 = TableAxisIndexEnum.Filter Then


            ' newFilter stays empty, so the WITH section holds only the original clause, or is
            ' absent when that clause is empty.
            Dim newFilter As String = ""

            If QueryTableResult.WithClause <> "" Then
                strMdxCommand &= "WITH|" & QueryTableResult.WithClause & "|"
                If newFilter <> "" Then
                    strMdxCommand &= newFilter & "|"
                End If
            Else
                If newFilter <> "" Then
                    strMdxCommand &= "WITH|" & newFilter & "|"
                End If
            End If

            strMdxCommand &= "SELECT|"
            ' With no axis objects the method returns without running anything.
            If QueryTableResult.QueryAxisObjects.Count <= 0 Then Return
            strMdxCommand &= QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
            strMdxCommand &= "ON AXIS(0)|"
            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                strMdxCommand &= ",|" & QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                strMdxCommand &= "ON AXIS(1)|"
            End If
            strMdxCommand &= "FROM|" & QueryTableResult.CubeName & "|"
            ' Example: original WHERE "[D].[X]" and cube "[Sales]" end the command with
            ' "FROM|[Sales]|WHERE|(|[D].[X]|)". An empty original WHERE means no WHERE section.
            If strLevelUniqueName <> "" Then
                strMdxCommand &= "WHERE|" & "(|" & strLevelUniqueName
                If strCaption <> "" Then
                    strMdxCommand &= ",|" & strCaption & "|"
                End If
                strMdxCommand &= "|)"
            Else
                If strCaption <> "" Then
                    strMdxCommand &= "WHERE|" & "(|" & strCaption
                    strMdxCommand &= "|)"
                End If
            End If

            strMdxCommand = CommonRoutines.OptimizeMdxCommand(strMdxCommand)

        Else
            If strBaseMeasure <> "" Then

                strMdxCommand = QueryTableResult.GetAddDimensionMdx(CurentLevel.Heirarchy, _
                                                                    strBaseMeasure, strMdxCommandWhereFilter, _
                                                                    MyTableAxisIndex2, False _
                                                                    , 1)

                strMdxCommand = CommonRoutines.OptimizeMdxCommand(strMdxCommand)

            End If

        End If
        ' Unlike the add path, there is no non-empty check here, because the command always
        ' contains SELECT by this point.
        If QueryTableResult.CellPropertiesClause <> "" Then
            strMdxCommand &= ControlChars.NewLine & ControlChars.NewLine & _
                         "CELL PROPERTIES" & ControlChars.NewLine & QueryTableResult.CellPropertiesClause
        End If
        If strMdxCommand <> "" Then
            ExecuteInternalQuery(strMdxCommand, False)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the query without the filter on MyLevel and without the calculated member named
    ''' MyMemberUniqueName. It records a RemoveFilter history entry and then runs the result. In
    ''' designer mode it only forwards a removal command.
    ''' </summary>
    Public Sub OnRemoveFilter(ByRef MyLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level, ByRef MyMemberUniqueName As String)


#Region " Non dinamic calculations "
        Dim NewMDX As String = ""
        Dim FilterPart As String = ""
        Dim WithPart As String = ""
        Dim WherePart As String = ""
        Dim MyQueryTableResult As QueryContext.QueryTableResult

        Try


            ' CheckForDesigner refreshes IsItDesigner on every call, so the designer route is
            ' chosen anew each time.
            CheckForDesigner()
            If IsItDesigner Then

                Dim strHN As String = ""
                Dim CPStrings As New GarroTix.Strings.CPStrings

                Try
                    ' The flag is cleared before dispatching, so it stays false even when the
                    ' dispatch throws.
                    IsItDesigner = False
                    strHN = MyLevel.HierarchyUniqueName
                    ' A case-insensitive substring match against the measures hierarchy name
                    ' chooses the measure variant of the command.
                    If strHN.ToUpper().Contains(measuresHUn.ToUpper) Then
                        Me.DesignerCommandClick(Nothing, Nothing, "RemoveFilterMeasure", False, strHN, Nothing, "200", "", Nothing, Nothing)
                    Else
                        Me.DesignerCommandClick(Nothing, Nothing, "RemoveFilter", False, strHN, Nothing, "200", "", Nothing, Nothing)
                    End If
                Catch e As Exception
                    GarroTix.Orion.Utility.E(e)
                End Try

                Return
            End If

            ' When table operations exist and a base MDX is stored, the query is rebuilt from that
            ' base. That base is the MDX saved below before AdditionalRowsAndColumnsCalculation
            ' changed it.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then

                Dim BaseMDXForCalculations As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                Dim SelectedCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Me.QueryTableResult.SelectedCube
                MyQueryTableResult = New QueryContext.QueryTableResult(SelectedCube, BaseMDXForCalculations, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)

                ' Update the DisplayMode 
                MyQueryTableResult.DisplayMode = QueryTableResult.DisplayMode

                ' Assign the table operations list 
                MyQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                ' Copy every measure except the sum and average ones
                Try
                    For Each Measure As QueryMeasure In QueryTableResult.QueryMeasures
                        ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out.
                        ' Any error while copying is swallowed, keeping whatever was copied so
                        ' far.
                        If Not Measure.MeasureCaption.Contains(SUMA_STRING) AndAlso Not Measure.MeasureCaption.Contains(AVG_STRING) Then
                            MyQueryTableResult.QueryMeasures.Add(Measure)

                        End If

                    Next
                Catch exMeasures As Exception
                End Try


            Else
                MyQueryTableResult = Me.QueryTableResult
            End If

#End Region

            If Not MyQueryTableResult.WithClause = "" Then

                ' WITH members are parsed out of the clause so that each one can be kept or
                ' dropped individually.
                MyQueryTableResult.ExtractWithMembers()
                ' New MDX
                If MyQueryTableResult.QueryWithMembers.Count > 0 Then
                    For Each MyWithMember As QueryWithMember In MyQueryTableResult.QueryWithMembers
                        ' Case-insensitive exact match: every other member is kept with a leading
                        ' space and a trailing pipe. Example: members A and B, removing "a", gives
                        ' "WITH| <B expression>|".
                        If Not MyWithMember.UniqueName.ToUpper.Equals(MyMemberUniqueName.ToUpper) Then
                            WithPart &= " " & MyWithMember.Expression & "|"
                        End If
                    Next
                End If

                ' If the removed member was the only one, the command has no WITH section.
                If Not WithPart = "" Then
                    NewMDX &= "WITH|" & WithPart
                End If

            End If

            NewMDX &= "SELECT|"

            ' There is no count check here. An empty axis list throws, is caught below, and no
            ' query runs.
            NewMDX &= MyQueryTableResult.QueryAxisObjects(0).AxisClause & "|"
            NewMDX &= "ON AXIS(0)" & "|"

            If MyQueryTableResult.QueryAxisObjects.Count > 1 Then
                NewMDX &= ",|" & MyQueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                NewMDX &= "ON AXIS(1)|"
            End If

            NewMDX &= "FROM|" & MyQueryTableResult.CubeName & "|"
            ' GetWhereClause(MyLevel) supplies the slicer text. An empty result means no WHERE
            ' section at all.
            WherePart = GetWhereClause(MyLevel)

            If Not WherePart = "" Then
                NewMDX &= "WHERE|" & "(|" & WherePart
                NewMDX &= "|)"
            End If

            ' Optimization runs before CELL PROPERTIES is appended, just as in the add and reset
            ' paths.
            NewMDX = CommonRoutines.OptimizeMdxCommand(NewMDX)

            If MyQueryTableResult.CellPropertiesClause <> "" Then
                NewMDX &= ControlChars.NewLine & ControlChars.NewLine & _
                             "CELL PROPERTIES" & ControlChars.NewLine & MyQueryTableResult.CellPropertiesClause

            End If

            ' The history entry is created before execution. Its parent comes from
            ' mvarQueryHistories, and it is named after the removed member.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.RemoveFilter)

            mvarQueryInternalBase.ShortName = MyMemberUniqueName
            mvarQueryInternalBase.ItemUniqueName = MyMemberUniqueName
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_REMOVE_FILTER & "(" & mvarQueryInternalBase.ShortName & ")"

            ' When the flag is set and operations exist, the MDX just built is saved, in the style
            ' value and in the field, as the new base. It is then replaced by the calculated
            ' version, so the next removal starts from this one.
            If TestingMod_SumAndAverage Then


                If MyQueryTableResult.TableOperationsList.Count > 0 Then


                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", NewMDX)
                    TableOperationsBaseMDX = NewMDX

                    NewMDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, MyQueryTableResult, NewMDX)

                End If
            End If
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
            ' Clearing the command after an error keeps a half-built query from running.
            NewMDX = ""
        End Try

        ' Execution sits outside the Try, so errors while running the query reach the caller,
        ' while errors while building it are reported and no query is run.
        If Not NewMDX = "" Then
            ExecuteInternalQuery(NewMDX, False)
        End If


    End Sub
End Class
End Namespace
