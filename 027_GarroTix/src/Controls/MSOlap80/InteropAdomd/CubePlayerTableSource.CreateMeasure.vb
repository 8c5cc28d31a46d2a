' Handles two context-menu commands that add a calculated measure to the cube table and re-run its
' MDX query. Both read the clicked menu item's Tag, which holds either a QueryTableParserMember or
' an AdomdClient.Member. From it they find the level and collect the unique names of the measure
' members already on that axis. Then they show two modal dialogs in order: a measure group picker,
' then a calculated measure editor. Finally they build a new MDX command from QueryTableResult,
' record a QueryHistory of type CalculatedMeasure in mvarQueryInternalBase, and pass the command
' to ExecuteInternalQuery.
#Region "Use Directives"

Imports C1.Win.C1Chart
Imports System.Resources
Imports System.Drawing.Text
Imports System.Data.OleDb
Imports C1.Win.C1FlexGrid
Imports System.Data.Common
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

Imports GarroTix.Utility
Imports GarroTix.Strings
Imports GarroTix.WinForms
Imports GarroTix.Orion.Core
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Forms.FormBase
Imports GarroTix.MiniGraph.Base
Imports GarroTix.Common.Utility
Imports GarroTix.Forms.FormGrid
Imports GarroTix.WinForms.Utility
Imports GarroTix.MiniGraph.Renderers
Imports GarroTix.CP3.Expressions.Lexer
Imports GarroTix.CP3.Expressions.Parser
Imports GarroTix.Controls.ControlBase
Imports C1.Win.C1FlexGridPrintable.PrintStyles
Imports GarroTix.Common.Tooltips.Classes.Presenter
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DataTypes
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Physical
Imports AdomdClient = Microsoft.AnalysisServices.AdomdClient

#End Region

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Builds the new MDX text itself from the pieces held in QueryTableResult (WITH clause, axis
    ''' clauses, cube name, WHERE clause). Pieces are joined with "|" and the whole string goes
    ''' through CommonRoutines.OptimizeMdxCommand before it runs.
    ''' </summary>
    Protected Overrides Sub OnMenuCreateMeasure(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender Is Nothing Then
            Return
        Else
            ' GetType Is compares exact types, so a class derived from ToolStripMenuItem is
            ' rejected here, as is any other sender.
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Return
        End If

        Dim myParentItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        If myParentItem Is Nothing Then Return
        If myParentItem.Tag Is Nothing Then Return

        Dim Index As Integer
        Dim myCreateLocalitiesLevel As Level = Nothing
        Dim mySelectedLevelMemberUniqueName As String = ""
        Dim currentAdomdMember As AdomdClient.Member = Nothing
        Dim currentDimensionMembers As QueryTableParserMembers = Nothing
        Dim currentCellMember As QueryAdomdCellMembers = Nothing
        Dim currentParserMember As QueryTableParserMember = Nothing
        Dim myMeasureUniqueNames As String = ""
        Dim myWithClause As String = ""
        Dim testTagType As Boolean = True
        ' Select Case True runs the first Case whose expression is True. A Tag of any other exact
        ' type matches neither Case, leaving myCreateLocalitiesLevel Nothing so the guard below
        ' returns.
        Select Case testTagType
            Case myParentItem.Tag.GetType Is GetType(QueryTableParserMember)
                currentParserMember = CType(myParentItem.Tag, QueryTableParserMember)
                myCreateLocalitiesLevel = mvarCurrentCube.LevelFromUniqueName(currentParserMember.LevelUniqueName)
                mySelectedLevelMemberUniqueName = currentParserMember.UniqueName
                ' The measure members on the clicked member's axis are joined into one list. For
                ' members A and B the result is "A ,|B"; the "|" marks a break for the MDX
                ' formatting used below.
                currentDimensionMembers = QueryTableResult.GetDimensionMembers(currentParserMember, True)
                If Not currentDimensionMembers Is Nothing AndAlso currentDimensionMembers.Count > 0 Then
                    For Index = 0 To currentDimensionMembers.Count - 1
                        If Not myMeasureUniqueNames = "" Then myMeasureUniqueNames &= " ,|"
                        myMeasureUniqueNames &= currentDimensionMembers(Index).UniqueName
                    Next
                End If
            Case myParentItem.Tag.GetType Is GetType(AdomdClient.Member)
                currentAdomdMember = CType(myParentItem.Tag, AdomdClient.Member)
                myCreateLocalitiesLevel = mvarCurrentCube.LevelFromUniqueName(currentAdomdMember.LevelName)

                mySelectedLevelMemberUniqueName = currentAdomdMember.UniqueName
                ' For an ADOMD member, the axis (rows or columns) is found first with
                ' GetTableAxisIndex and passed on, because the cell member lookup needs to know
                ' which axis to read.
                currentCellMember = QueryTableResult.GetDimensionMembers(currentAdomdMember, GetTableAxisIndex(currentAdomdMember))
                If Not currentCellMember Is Nothing AndAlso currentCellMember.Count > 0 Then
                    For Index = 0 To currentCellMember.Count - 1
                        If Not myMeasureUniqueNames = "" Then myMeasureUniqueNames &= " ,|"
                        myMeasureUniqueNames &= currentCellMember(Index).UniqueName
                    Next Index
                End If
        End Select

        ' The command only applies when the clicked member belongs to a level found in the current
        ' cube that is a measure level; anything else returns without showing a dialog.
        If myCreateLocalitiesLevel Is Nothing Then Return
        If Not myCreateLocalitiesLevel.IsMeasureLevel Then Return

        Dim mySelectMeasureGroupDimensionsDlg As DialogSelectMeasureGroup = Nothing
        Dim localCPGroup As CPMeasureGroup = Nothing
        ' Any exception while building or showing the picker is swallowed. If it happens before
        ' MeasureGroup is read, localCPGroup stays Nothing and the method returns at the next
        ' check.
        Try
            mySelectMeasureGroupDimensionsDlg = New DialogSelectMeasureGroup(myCreateLocalitiesLevel, "M")

            mySelectMeasureGroupDimensionsDlg.ImageList16 = ImageList16
            mySelectMeasureGroupDimensionsDlg.ImageList16Olap = ImageList16Olap

            mySelectMeasureGroupDimensionsDlg.InitailiseControlState()

            mySelectMeasureGroupDimensionsDlg.SetButtonIcons()
            mySelectMeasureGroupDimensionsDlg.ShowDialog()
            ' The group is taken only when the user confirmed; cancelling leaves localCPGroup
            ' Nothing.
            If mySelectMeasureGroupDimensionsDlg.DialogOk = True Then
                localCPGroup = mySelectMeasureGroupDimensionsDlg.MeasureGroup
            End If
            mySelectMeasureGroupDimensionsDlg.Close()
            mySelectMeasureGroupDimensionsDlg.Dispose()
            mySelectMeasureGroupDimensionsDlg = Nothing
        Catch ex As Exception

        End Try

        If localCPGroup Is Nothing Then Return

        Dim mCurrentMeasure As Measure = Nothing
        ' The editor is built for the chosen measure group, and its image lists are set before
        ' InitialiseControlState runs.
        Dim myDialog As New DialogCalculatedMeasureEditor(localCPGroup)

        myDialog.ImageList16 = Me.ImageList16
        myDialog.ImageList16Olap = Me.ImageList16Olap

        myDialog.InitialiseControlState()

        myDialog.ShowDialog()

        If Not myDialog Is Nothing Then
            If myDialog.DialogOk = True Then
                mCurrentMeasure = myDialog.Measure
            End If
            myDialog.Close()
            myDialog.Dispose()
            myDialog = Nothing
        End If
        ' Nothing more happens unless the editor was confirmed with a measure: no query and no
        ' history entry.
        If mCurrentMeasure Is Nothing Then Return

        ' The new measure joins the axis list, and its expression joins the local WITH text, only
        ' when it has a WITH MEMBER expression. Otherwise it is not added to the query built
        ' below.
        If Not mCurrentMeasure.WithMemberExpression = String.Empty Then
            If Not myMeasureUniqueNames = "" Then myMeasureUniqueNames &= " ,|"
            myMeasureUniqueNames &= DirectCast(mCurrentMeasure, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
            myWithClause &= mCurrentMeasure.WithMemberExpression & "|"
        End If

        Dim selectClause As String = ""
        Dim withClauseTemp As String = ""

        ' With an empty member list, selectClause stays "" and no query is executed at the end.
        If Not myMeasureUniqueNames = "" Then
            If Not QueryTableResult.WithClause = "" Then
                withClauseTemp = QueryTableResult.WithClause
            End If

            ' The query's existing WITH definitions are kept and the new one follows them, so
            ' calculated members already in use still resolve. Only one "WITH" keyword is written
            ' whichever side supplies it.
            If Not withClauseTemp = "" Then
                selectClause &= "WITH|" & withClauseTemp & "|"

                If Not myWithClause = "" Then
                    selectClause &= myWithClause & "|"
                End If
            Else
                If Not myWithClause = "" Then
                    selectClause &= "WITH|" & myWithClause & "|"
                End If
            End If

            selectClause &= "SELECT|"
            Dim testUpperDimension As Boolean = False

            ' The Select value is False, so a Case matches when its test is False. The first Case
            ' therefore runs when currentParserMember is set, and the second when
            ' currentAdomdMember is set.
            Select Case testUpperDimension
                Case currentParserMember Is Nothing
                    myMeasureUniqueNames = QueryTableResult.GetDimensionMdxCommand(currentParserMember, myMeasureUniqueNames)
                    Select Case currentParserMember.TableAxisIndex
                        ' Measures on columns: the new measure list replaces axis 0, and the
                        ' existing axis 1 clause is copied unchanged.
                        Case TableAxisIndexEnum.Columns
                            If QueryTableResult.QueryAxisObjects.Count > 0 Then
                                ' NON EMPTY is kept if the old axis 0 clause begins with it after
                                ' trimming, in any letter case. "  non empty {...}" qualifies,
                                ' while "{...}" gives plain measures.
                                If Microsoft.VisualBasic.Strings.Left(Trim(QueryTableResult.QueryAxisObjects(0).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then
                                    selectClause &= "NON EMPTY" & "|"
                                End If
                            End If
                            selectClause &= myMeasureUniqueNames & "|" & "ON AXIS(0)" & "|"

                            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                                selectClause &= "," & "|"
                                selectClause &= QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                                selectClause &= "ON AXIS(1)" & "|"
                            End If
                        ' Measures on rows: the old axis 0 clause is kept, and the new list goes
                        ' on axis 1 with NON EMPTY when the old axis 1 clause started with it.
                        Case TableAxisIndexEnum.Rows
                            selectClause &= QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                            selectClause &= "ON AXIS(0)" & "," & "|"
                            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                                If Microsoft.VisualBasic.Strings.Left(Trim(QueryTableResult.QueryAxisObjects(1).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then
                                    selectClause &= "NON EMPTY" & "|"
                                End If
                            End If
                            selectClause &= myMeasureUniqueNames & "|"
                            selectClause &= "ON AXIS(1)" & "|"
                    End Select
                ' Same layout as above for an ADOMD member, with the axis taken from
                ' GetTableAxisIndex instead of a stored property.
                Case currentAdomdMember Is Nothing
                    myMeasureUniqueNames = QueryTableResult.GetDimensionMdxCommand(currentAdomdMember, myMeasureUniqueNames)
                    Select Case GetTableAxisIndex(currentAdomdMember)
                        Case TableAxisIndexEnum.Columns
                            If QueryTableResult.QueryAxisObjects.Count > 0 Then
                                If Microsoft.VisualBasic.Strings.Left(Trim(QueryTableResult.QueryAxisObjects(0).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then
                                    selectClause &= "NON EMPTY" & "|"
                                End If
                            End If
                            selectClause &= myMeasureUniqueNames & "|" & "ON AXIS(0)" & "|"

                            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                                selectClause &= "," & "|"
                                selectClause &= QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                                selectClause &= "ON AXIS(1)" & "|"
                            End If
                        Case TableAxisIndexEnum.Rows
                            selectClause &= QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                            selectClause &= "ON AXIS(0)" & "," & "|"
                            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                                If Microsoft.VisualBasic.Strings.Left(Trim(QueryTableResult.QueryAxisObjects(1).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then
                                    selectClause &= "NON EMPTY" & "|"
                                End If
                            End If
                            selectClause &= myMeasureUniqueNames & "|"
                            selectClause &= "ON AXIS(1)" & "|"
                    End Select
            End Select

            ' FROM uses the current cube name, and the slicer from the current result is carried
            ' over when it exists, so the filter context does not change.
            selectClause &= "FROM" & "|"
            selectClause &= QueryTableResult.CubeName & "|"
            If Not QueryTableResult.WhereClause = "" Then
                selectClause &= "WHERE" & "|" & QueryTableResult.WhereClause
            End If
            ' The "|"-separated text is handed to OptimizeMdxCommand only after every clause has
            ' been appended.
            selectClause = CommonRoutines.OptimizeMdxCommand(selectClause)
        End If

        ' A new history record of drill type CalculatedMeasure replaces mvarQueryInternalBase
        ' before the query is executed, under the same parent as the existing histories.
        mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.CalculatedMeasure)
        If Not myCreateLocalitiesLevel Is Nothing AndAlso Not mCurrentMeasure Is Nothing Then
            DirectCast(mvarQueryInternalBase, QueryHistory).ShortName = mCurrentMeasure.Name
            DirectCast(mvarQueryInternalBase, QueryHistory).ItemUniqueName = CType(mCurrentMeasure, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
            ' The friendly name is the localized prefix followed by the short name in brackets.
            ' For a measure named Margin it becomes the prefix text plus "(Margin)".
            DirectCast(mvarQueryInternalBase, QueryHistory).FriendlyName = My.Resources.CubePlayerLocalization.Z0015_ADD_CALC_MEAUSRE & "(" & DirectCast(mvarQueryInternalBase, QueryHistory).ShortName & ")"
        End If

        ' The query runs only when a command was built, meaning the collected member list was not
        ' empty.
        If Not selectClause = "" Then
            ExecuteInternalQuery(selectClause, False)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as OnMenuCreateMeasure up to the editor dialog. Here, though, the query text is
    ''' produced by QueryTableResult.GetInsertDimensionMdx rather than assembled clause by clause.
    ''' It also supports a table that has table operations applied, through the
    ''' "TableOperationsBaseMDX" style value.
    ''' </summary>
    Private Sub OnMenuCreateCustomMeasure(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender Is Nothing Then
            Return
        Else
            ' Only an exact ToolStripMenuItem with a Tag passes; other senders return quietly.
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Return
        End If

        Dim myParentItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        If myParentItem Is Nothing Then Return
        If myParentItem.Tag Is Nothing Then Return

        Dim Index As Integer
        Dim myCreateLocalitiesLevel As Level = Nothing
        Dim mySelectedLevelMemberUniqueName As String = ""
        Dim currentAdomdMember As AdomdClient.Member = Nothing
        Dim currentDimensionMembers As QueryTableParserMembers = Nothing
        Dim currentCellMember As QueryAdomdCellMembers = Nothing
        Dim currentParserMember As QueryTableParserMember = Nothing
        Dim myMeasureUniqueNames As String = ""
        Dim myCalculatedMeasureStatement As String = ""
        Dim CurrentMeasure As Measure
        Dim testTagType As Boolean = True
        ' Tag dispatch identical to OnMenuCreateMeasure: the first matching exact type wins, and
        ' no match leaves the level Nothing.
        Select Case testTagType
            Case myParentItem.Tag.GetType Is GetType(QueryTableParserMember)
                currentParserMember = CType(myParentItem.Tag, QueryTableParserMember)
                myCreateLocalitiesLevel = mvarCurrentCube.LevelFromUniqueName(currentParserMember.LevelUniqueName)
                mySelectedLevelMemberUniqueName = currentParserMember.UniqueName
                currentDimensionMembers = QueryTableResult.GetDimensionMembers(currentParserMember, True)
                If Not currentDimensionMembers Is Nothing AndAlso currentDimensionMembers.Count > 0 Then
                    For Index = 0 To currentDimensionMembers.Count - 1
                        If Not myMeasureUniqueNames = "" Then myMeasureUniqueNames &= " ,|"
                        myMeasureUniqueNames &= currentDimensionMembers(Index).UniqueName
                    Next
                End If
            Case myParentItem.Tag.GetType Is GetType(AdomdClient.Member)
                currentAdomdMember = CType(myParentItem.Tag, AdomdClient.Member)
                myCreateLocalitiesLevel = mvarCurrentCube.LevelFromUniqueName(currentAdomdMember.LevelName)

                mySelectedLevelMemberUniqueName = currentAdomdMember.UniqueName
                currentCellMember = QueryTableResult.GetDimensionMembers(currentAdomdMember, GetTableAxisIndex(currentAdomdMember))
                If Not currentCellMember Is Nothing AndAlso currentCellMember.Count > 0 Then
                    For Index = 0 To currentCellMember.Count - 1
                        If Not myMeasureUniqueNames = "" Then myMeasureUniqueNames &= " ,|"
                        myMeasureUniqueNames &= currentCellMember(Index).UniqueName
                    Next Index
                End If
        End Select

        ' Returns unless the clicked member sits on a measure level of the current cube.
        If myCreateLocalitiesLevel Is Nothing Then Return
        If Not myCreateLocalitiesLevel.IsMeasureLevel Then Return

        Dim mySelectMeasureGroupDimensionsDlg As DialogSelectMeasureGroup = Nothing
        Dim localCPGroup As CPMeasureGroup = Nothing
        ' Exceptions in the group picker are swallowed; without a confirmed group the method
        ' returns just below.
        Try
            mySelectMeasureGroupDimensionsDlg = New DialogSelectMeasureGroup(myCreateLocalitiesLevel, "M")

            mySelectMeasureGroupDimensionsDlg.ImageList16 = ImageList16
            mySelectMeasureGroupDimensionsDlg.ImageList16Olap = ImageList16Olap

            mySelectMeasureGroupDimensionsDlg.InitailiseControlState()

            mySelectMeasureGroupDimensionsDlg.SetButtonIcons()
            mySelectMeasureGroupDimensionsDlg.ShowDialog()
            If mySelectMeasureGroupDimensionsDlg.DialogOk = True Then
                localCPGroup = mySelectMeasureGroupDimensionsDlg.MeasureGroup
            End If
            mySelectMeasureGroupDimensionsDlg.Close()
            mySelectMeasureGroupDimensionsDlg.Dispose()
            mySelectMeasureGroupDimensionsDlg = Nothing
        Catch ex As Exception

        End Try

        If localCPGroup Is Nothing Then Return

        CurrentMeasure = Nothing
        ' Unlike the first handler, failures in the editor are also swallowed here, leaving
        ' CurrentMeasure Nothing so the method returns further down.
        Try
            Dim myDialog As New DialogCalculatedMeasureEditor(localCPGroup)

            myDialog.ImageList16 = Me.ImageList16
            myDialog.ImageList16Olap = Me.ImageList16Olap

            myDialog.InitialiseControlState()

            myDialog.ShowDialog()

            If Not myDialog Is Nothing Then
                If myDialog.DialogOk = True Then CurrentMeasure = myDialog.Measure
                myDialog.Close()
                myDialog.Dispose()
                myDialog = Nothing
            End If
        Catch ex As Exception

        End Try

        Dim myQueryTableResult As QueryTableResult
        Dim strMeasure As String
        'My code
        Dim myQueryMeasure As QueryMeasure
        ' Chooses the result object the MDX is built from. When table operations exist and a base
        ' MDX was stored earlier, a fresh result is rebuilt from that stored text. Otherwise the
        ' current QueryTableResult is used as it is.
        Select Case True
            Case QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))

                strMeasure = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                ' The rebuilt result uses the current cube and row and column hierarchies with the
                ' stored base MDX, then takes the display mode and operations list from the
                ' current result.
                myQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, strMeasure, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                myQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                myQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList
                Try
                    ' Measures whose caption contains SUMA_STRING or AVG_STRING are skipped, and
                    ' all others are added. An exception stops the copy but keeps the measures
                    ' already added.
                    For Each myQueryMeasure In Me.QueryTableResult.QueryMeasures
                        If Not myQueryMeasure.MeasureCaption.Contains(SUMA_STRING) AndAlso _
                        Not myQueryMeasure.MeasureCaption.Contains(AVG_STRING) Then
                            myQueryTableResult.QueryMeasures.Add(myQueryMeasure)
                        End If

                    Next
                Catch ex As Exception
                End Try

            Case Else
                myQueryTableResult = QueryTableResult
        End Select

        ' This check comes after the result object was chosen, so a cancelled editor still returns
        ' without running a query.
        If CurrentMeasure Is Nothing Then Return
        'End My code

        If Not myMeasureUniqueNames = "" Then myMeasureUniqueNames &= " ,|"
        ' Here the new measure's unique name is always appended, even when it has no WITH
        ' expression.
        myMeasureUniqueNames &= DirectCast(CurrentMeasure, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
        myCalculatedMeasureStatement = CurrentMeasure.WithMemberExpression
        ' Related WITH expressions are appended only when the measure has its own WITH MEMBER
        ' expression; an empty expression stays empty.
        If Not myCalculatedMeasureStatement = String.Empty Then myCalculatedMeasureStatement &= CurrentMeasure.ExtractRelatedWithExpression

        Dim selectClause As String = ""
        Dim testUpperDimension As Boolean = False

        If Not myMeasureUniqueNames = "" Then
            testUpperDimension = True

            ' testUpperDimension is True, so the Case True branch runs when currentParserMember is
            ' set. Otherwise the nested Select tests currentAdomdMember the same way.
            Select Case testUpperDimension = (Not currentParserMember Is Nothing)
                Case True
                    Select Case currentParserMember.TableAxisIndex
                        Case TableAxisIndexEnum.Columns
                            Dim localCommand As CPStrings = New CPStrings
                            ' The current column dimensions are collected into localCommand first,
                            ' because GetInsertDimensionMdx builds the new axis text from them.
                            myQueryTableResult.ExtractColumnDimensions(localCommand, True)
                            ' The parser member's hierarchy, the collected dimensions, the member
                            ' list, the WITH statement and the target axis go into
                            ' GetInsertDimensionMdx, and its return value becomes the full
                            ' command.
                            selectClause = myQueryTableResult.GetInsertDimensionMdx(currentParserMember.Level.Heirarchy, localCommand, myMeasureUniqueNames, myCalculatedMeasureStatement, TableAxisIndexEnum.Columns, True, True)
                        Case TableAxisIndexEnum.Rows
                            Dim localCommand As CPStrings = New CPStrings
                            myQueryTableResult.ExtractRowDimensions(localCommand, True)
                            selectClause = myQueryTableResult.GetInsertDimensionMdx(currentParserMember.Level.Heirarchy, localCommand, myMeasureUniqueNames, myCalculatedMeasureStatement, TableAxisIndexEnum.Rows, True, True)
                    End Select
                Case False
                    Select Case testUpperDimension = (Not currentAdomdMember Is Nothing)
                        Case True
                            Select Case GetTableAxisIndex(currentAdomdMember)
                                Case TableAxisIndexEnum.Columns
                                    Dim localCommand As CPStrings = New CPStrings
                                    myQueryTableResult.ExtractColumnDimensions(localCommand, True)
                                    ' An ADOMD member carries no hierarchy of its own here, so it
                                    ' is looked up with GetParentHeirarchy on the current cube.
                                    selectClause = myQueryTableResult.GetInsertDimensionMdx(mvarCurrentCube.GetParentHeirarchy(currentAdomdMember), localCommand, myMeasureUniqueNames, myCalculatedMeasureStatement, TableAxisIndexEnum.Columns, True, True)
                                Case TableAxisIndexEnum.Rows
                                    Dim localCommand As CPStrings = New CPStrings
                                    myQueryTableResult.ExtractRowDimensions(localCommand, True)
                                    selectClause = myQueryTableResult.GetInsertDimensionMdx(mvarCurrentCube.GetParentHeirarchy(currentAdomdMember), localCommand, myMeasureUniqueNames, myCalculatedMeasureStatement, TableAxisIndexEnum.Rows, True, True)
                            End Select
                    End Select
            End Select
            ' Runs even if no branch above set selectClause, in which case it starts from "".
            selectClause = CommonRoutines.OptimizeMdxCommand(selectClause)

            ' The CELL PROPERTIES section is appended after optimizing, so it is added to the
            ' optimized text unchanged, separated by blank lines.
            If Not myQueryTableResult.CellPropertiesClause = "" Then selectClause &= ControlChars.NewLine & ControlChars.NewLine & "CELL PROPERTIES" & ControlChars.NewLine & myQueryTableResult.CellPropertiesClause
        End If
        If Not selectClause = "" Then

            mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.CalculatedMeasure)
            If Not myCreateLocalitiesLevel Is Nothing AndAlso Not CurrentMeasure Is Nothing Then
                ' The short name comes from MemberCaption here, while OnMenuCreateMeasure uses
                ' Name.
                DirectCast(mvarQueryInternalBase, QueryHistory).ShortName = CurrentMeasure.MemberCaption
                DirectCast(mvarQueryInternalBase, QueryHistory).ItemUniqueName = CType(CurrentMeasure, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
                DirectCast(mvarQueryInternalBase, QueryHistory).FriendlyName = My.Resources.CubePlayerLocalization.Z0015_ADD_CALC_MEAUSRE & "(" & DirectCast(mvarQueryInternalBase, QueryHistory).ShortName & ")"
            End If

            ' When TestingMod_SumAndAverage is on and table operations exist, the plain command is
            ' saved first. Then the text actually executed is replaced by the result of
            ' AdditionalRowsAndColumnsCalculation.
            If TestingMod_SumAndAverage = True Then
                If myQueryTableResult.TableOperationsList.Count > 0 Then
                    ' Saving the command without the extra rows and columns lets the next call of
                    ' this method rebuild its result from it, in the branch that reads
                    ' "TableOperationsBaseMDX".
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", selectClause)
                    TableOperationsBaseMDX = selectClause
                    selectClause = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, myQueryTableResult, selectClause)


                End If
            End If

            ' Executes either the plain command or, with table operations, the command extended by
            ' AdditionalRowsAndColumnsCalculation.
            ExecuteInternalQuery(selectClause, False)
        End If
    End Sub
End Class
End Namespace
