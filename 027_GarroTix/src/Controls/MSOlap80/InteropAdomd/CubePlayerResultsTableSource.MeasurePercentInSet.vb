' Handles the percent-in-set command for a measure chosen from a results-table menu. It rebuilds
' the table's MDX so that a calculated measure shows each cell's value as a share of that
' measure's sum over a set of members of the other hierarchies. The menu item's Tag supplies the
' measure, either as a parsed table member or as an ADOMD Member. The current QueryTableResult
' supplies axes, measures and the WITH, WHERE and cell-property clauses; when table operations are
' active, a result rebuilt from a stored base MDX is used instead. Named sets, the total set and
' the calculated member are gathered into a WITH block, and the SELECT places the measure list at
' the position of the measure's hierarchy. The command is recorded as a new QueryHistory and run
' through ExecuteInternalQuery, except in designer mode, where it goes to DesignerCommandClick and
' no query runs.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports GarroTix.Utility
Imports GarroTix.Strings
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Orion
Imports GarroTix.C1
Imports GarroTix.CP3.Expressions
Imports GarroTix.Common.Tooltips
Imports GarroTix.MiniGraph
Imports GarroTix.Graph
Imports System
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.AdomdConstants
Imports C1.C1Preview

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

#Region " Percent in Set "

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Measure Percent Set
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Protected NotOverridable Overrides Sub OnMeasurePercentInSet(ByVal sender As System.Object, ByVal e As System.EventArgs)

            ' uName, caption, dimensionObject and the axis index are filled from the menu Tag
            ' below. Each starts empty or undefined, so a Tag of any other type falls through to
            ' the guards after the table is chosen, and those guards end the command.
            Dim uName As String = ""
            Dim caption As String = ""
            Dim calculatemeasureMDX As String = ""
            Dim measureInternalTableAxisIndex As QueryContext.TableAxisIndexEnum = QueryContext.TableAxisIndexEnum.AxisIndexUndefined
            Dim dimensionObject As Heirarchy = Nothing

            ' Only a menu item can carry the measure this command works on, so any other sender
            ' ends the command at once.
            If sender Is Nothing Then Exit Sub

            ' The test compares exact types, so a class derived from ToolStripMenuItem is rejected
            ' just like any other sender.
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
            Dim menu As ToolStripMenuItem
            menu = CType(sender, ToolStripMenuItem)

            If menu Is Nothing Then Exit Sub
            ' The Tag carries the measure the menu was opened on; without it there is nothing to
            ' compute.
            If menu.Tag Is Nothing Then Exit Sub

            ' Any exception raised while the query is built or run ends the command and is
            ' reported.
            Try
                ' Two Tag types are accepted, and both must resolve to a level flagged as a
                ' measure level. Any other member, or a Tag of another type, leaves the captured
                ' values empty.
                Select Case menu.Tag.GetType
                    Case GetType(QueryTableParserMember)
                        Dim parsermember As QueryTableParserMember = CType(menu.Tag, QueryTableParserMember)
                        If parsermember Is Nothing Then Exit Sub
                        If parsermember.Level Is Nothing Then Exit Sub
                        If parsermember.Level.IsMeasureLevel = False Then Exit Sub

                        ' The unique name identifies the measure inside the query text, while the
                        ' caption becomes the base of the new calculated member's name. A parsed
                        ' member carries its level, hierarchy and table axis directly, so no cube
                        ' lookup is needed.
                        uName = parsermember.UniqueName
                        caption = parsermember.Caption
                        dimensionObject = parsermember.Level.Heirarchy
                        measureInternalTableAxisIndex = parsermember.TableAxisIndex

                    Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        Dim adomdmember As Microsoft.AnalysisServices.AdomdClient.Member = CType(menu.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                        If adomdmember Is Nothing Then Exit Sub
                        Dim adomdlevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                        ' An ADOMD member only names its level, so the level is looked up in the
                        ' selected cube by that unique name. A name the cube does not resolve ends
                        ' the command.
                        adomdlevel = QueryTableResult.SelectedCube.LevelFromUniqueName(adomdmember.LevelName)
                        If adomdlevel Is Nothing Then Exit Sub
                        If adomdlevel.IsMeasureLevel = False Then Exit Sub

                        uName = adomdmember.UniqueName
                        caption = adomdmember.Caption
                        dimensionObject = adomdlevel.Heirarchy
                        ' The ADOMD member holds no table axis of its own, so GetTableAxisIndex
                        ' derives it from the member.
                        measureInternalTableAxisIndex = GetTableAxisIndex(adomdmember)
                End Select

                Dim tableresulttouse As QueryContext.QueryTableResult

                ' Runs when table operations are present and a base MDX was stored by an earlier
                ' run (see the end of this method). A fresh result is then built from that base
                ' text with the same cube and the same row and column hierarchies, so the new
                ' query starts from the table as it was before the operations added their rows and
                ' columns.
                If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                    Dim basemdxstring As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    tableresulttouse = New QueryContext.QueryTableResult(QueryTableResult.SelectedCube, basemdxstring, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                    ' The display mode and the operations list are carried over from the current
                    ' result, so AdditionalRowsAndColumnsCalculation can later apply the same
                    ' operations to the new query.
                    tableresulttouse.DisplayMode = QueryTableResult.DisplayMode
                    tableresulttouse.TableOperationsList = QueryTableResult.TableOperationsList
                    Try
                        ' Measures are copied one at a time. An exception while copying is caught
                        ' here, and the command goes on with whatever measures were added so far.
                        For Each cpMeasure As QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                            'At this point we can take out the SUMA and AVG measures, because otherwise they will be included in the set with the rest of the measures!
                            If Not cpMeasure.MeasureCaption.Contains(SUMA_STRING) AndAlso Not cpMeasure.MeasureCaption.Contains(AVG_STRING) Then
                                tableresulttouse.QueryMeasures.Add(cpMeasure)
                            End If
                        Next
                    Catch ex As Exception

                    End Try

                Else
                    ' Without table operations or a stored base MDX, the current result is used as
                    ' is, so everything below reads the live query's axes, measures and clauses.
                    tableresulttouse = QueryTableResult
                End If

                ' These guards catch a Tag of another type, or a member that lacked a hierarchy,
                ' name, caption or axis.
                If dimensionObject Is Nothing Then Exit Sub
                If uName = "" Then Exit Sub
                If caption = "" Then Exit Sub
                ' -1 is treated as no axis. The member must lie on a known table axis for the set
                ' building below to pick a branch.
                If measureInternalTableAxisIndex = -1 Then Exit Sub

                Dim rowResultSetCaption As String = ""

                Dim firstdimensionlevelMDX As String = ""
                Dim rowClause As String = ""
                Dim rowClauseProperties As String = ""

                ' Axis 0 supplies the text later used for the column set, held in rowClause,
                ' together with its DIMENSION PROPERTIES list. Axis 1, when present, supplies the
                ' row set text and its properties.
                If tableresulttouse.QueryAxisObjects.Count > 0 Then
                    rowClause = tableresulttouse.QueryAxisObjects(0).NoDimensionPropertiesString
                    firstdimensionlevelMDX &= tableresulttouse.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If

                If tableresulttouse.QueryAxisObjects.Count > 1 Then
                    rowResultSetCaption = tableresulttouse.QueryAxisObjects(1).NoDimensionPropertiesString
                    rowClauseProperties &= tableresulttouse.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If

                ' Axis 0 is required; with no axis-0 text no query can be built.
                If rowClause = "" Then Exit Sub

                Dim measureReference As String = ""

                Dim colResultSetCaptionMDX As String = ""
                Dim colResultSetMDX As String = ""
                Dim rowResultSetMDX As String = ""
                Dim rowResultSetCaptionMDX As String = ""

                Dim totallevelMDX As String
                Dim totalsetMDX As String

                Dim cpstringsTuple As New CPStrings
                ' tupleMDX will hold the tuple whose value is divided by the set total: the chosen
                ' measure together with the current member of every other hierarchy on the
                ' measure's axis list.
                Dim tupleMDX As String = ""

                ' A named row set is declared only when axis 1 exists. The base name goes through
                ' GetSetUniqueName with the chosen table, and an empty answer ends the command.
                ' The definition reads SET name AS 'axis 1 text', with '|' between the pieces, as
                ' in all command text built here.
                If rowResultSetCaption <> "" Then
                    rowResultSetMDX &= "CubePlayerRowSet"
                    rowResultSetMDX = GetSetUniqueName(rowResultSetMDX, tableresulttouse)

                    If rowResultSetMDX = "" Then
                        Exit Sub
                    End If

                    rowResultSetCaptionMDX &= "SET|"
                    rowResultSetCaptionMDX &= rowResultSetMDX & "|"
                    rowResultSetCaptionMDX &= "AS|"
                    rowResultSetCaptionMDX &= "'|"
                    rowResultSetCaptionMDX &= rowResultSetCaption & "|"
                    rowResultSetCaptionMDX &= "'|"

                End If

                'Col set
                colResultSetMDX &= "CubePlayerColumnSet"
                ' The column set is always declared. Its name comes from GetSetUniqueName and its
                ' definition is the axis 0 text held in rowClause; an empty name ends the command.
                colResultSetMDX = GetSetUniqueName(colResultSetMDX, tableresulttouse)

                If colResultSetMDX = "" Then
                    Exit Sub
                End If

                colResultSetCaptionMDX &= "SET|"
                colResultSetCaptionMDX &= colResultSetMDX & "|"
                colResultSetCaptionMDX &= "AS|"
                colResultSetCaptionMDX &= "'|"
                colResultSetCaptionMDX &= rowClause & "|"
                colResultSetCaptionMDX &= "'|"

                ' The total set is the set over which the measure is summed. Its name goes in
                ' totallevelMDX and its SET definition in totalsetMDX. Both stay empty when no
                ' branch below fills them, which sends the later code to the fallback that sums
                ' over the whole row or column set.
                totallevelMDX = ""
                totalsetMDX = ""
                ' The branch follows the measure's axis index. onrows reads the column hierarchies
                ' and takes extracts from axis 0; oncolumns reads the row hierarchies and takes
                ' extracts from axis 1.
                Select Case measureInternalTableAxisIndex
                    Case QueryContext.TableAxisIndexEnum.onrows
                        Dim cpstringsDimension As New CPStrings
                        ' The list is filled with unique names that are compared below against the
                        ' unique name of the measure's hierarchy.
                        tableresulttouse.ExtractColumnDimensions(cpstringsDimension, True)

                        ' With more than one hierarchy, the measure must be paired with the
                        ' current members of the other hierarchies. With one or none, the else
                        ' branch uses the measure alone.
                        If Not cpstringsDimension Is Nothing AndAlso cpstringsDimension.Count > 1 Then

                            Dim cpstringDimensionLevelMeasures As New CPStrings

                            ' Each hierarchy becomes one tuple member, in list order. The
                            ' measure's own hierarchy is replaced by the measure's unique name,
                            ' and every other one becomes Name.CurrentMember and is also kept for
                            ' the total set. Example: with hierarchies [H1], the measure's
                            ' hierarchy [M] and [H2], and measure [M].[X], the tuple reads
                            ' ([H1].CurrentMember,[M].[X],[H2].CurrentMember) and the kept list is
                            ' [H1], [H2].
                            For aux As Integer = 0 To cpstringsDimension.Count - 1
                                If tupleMDX <> "" Then
                                    tupleMDX &= ","
                                End If
                                If Not dimensionObject.UniqueName.Equals(cpstringsDimension(aux)) Then
                                    tupleMDX &= cpstringsDimension(aux) & ".CurrentMember"
                                    cpstringDimensionLevelMeasures.Add(cpstringsDimension(aux))
                                Else
                                    tupleMDX &= uName
                                End If
                            Next

                            If tupleMDX <> "" Then
                                tupleMDX = "(" & tupleMDX & ")"
                            End If

                            ' The kept hierarchies are turned into a set by crossjoining the
                            ' axis-0 extract of each: one gives {E0}, two give
                            ' CrossJoin({E0},{E1}), and more nest to the left. With no kept
                            ' hierarchy nothing is built here, and the fallback further down
                            ' supplies the total set.
                            If cpstringDimensionLevelMeasures.Count > 0 Then
                                totalsetMDX = ""
                                Dim crossjoinextract As String = ""
                                Select Case cpstringDimensionLevelMeasures.Count
                                    Case 1
                                        crossjoinextract &= "{|"
                                        crossjoinextract &= tableresulttouse.QueryAxisObjects(0).GetExtractString(cpstringDimensionLevelMeasures(0)) & "|"
                                        crossjoinextract &= "}|"
                                    Case 2
                                        crossjoinextract &= "CrossJoin|"
                                        crossjoinextract &= "(|"
                                        crossjoinextract &= "{|"
                                        crossjoinextract &= tableresulttouse.QueryAxisObjects(0).GetExtractString(cpstringDimensionLevelMeasures(0)) & "|"
                                        crossjoinextract &= "}|"
                                        crossjoinextract &= ",|"
                                        crossjoinextract &= "{|"
                                        crossjoinextract &= tableresulttouse.QueryAxisObjects(0).GetExtractString(cpstringDimensionLevelMeasures(1)) & "|"
                                        crossjoinextract &= "}|"
                                        crossjoinextract &= ")|"
                                    ' For n kept hierarchies, n-2 'CrossJoin(' openers are written
                                    ' first, then the inner CrossJoin of the first two, then
                                    ' ',{Ek})' for k = 2 to n-1, each closing one opener. Example
                                    ' with 4:
                                    ' CrossJoin(CrossJoin(CrossJoin({E0},{E1}),{E2}),{E3}).
                                    Case Is > 2
                                        Dim crossextraextract As String = ""
                                        crossextraextract &= "CrossJoin|"
                                        crossextraextract &= "(|"
                                        crossextraextract &= "{|"
                                        crossextraextract &= tableresulttouse.QueryAxisObjects(0).GetExtractString(cpstringDimensionLevelMeasures(0)) & "|"
                                        crossextraextract &= "}|"
                                        crossextraextract &= ",|"
                                        crossextraextract &= "{|"
                                        crossextraextract &= tableresulttouse.QueryAxisObjects(0).GetExtractString(cpstringDimensionLevelMeasures(1)) & "|"
                                        crossextraextract &= "}|"
                                        crossextraextract &= ")|"

                                        ' The count is above 2 in this case, so auxcount is never
                                        ' negative here and the loops always run at least once.
                                        Dim auxcount As Integer = cpstringDimensionLevelMeasures.Count - 3
                                        If auxcount >= 0 Then
                                            For aux As Integer = 2 To cpstringDimensionLevelMeasures.Count - 1
                                                crossjoinextract &= "CrossJoin|"
                                                crossjoinextract &= "(|"
                                            Next

                                            crossjoinextract &= crossextraextract

                                            For aux As Integer = 2 To cpstringDimensionLevelMeasures.Count - 1
                                                crossjoinextract &= ",|"
                                                crossjoinextract &= "{|"
                                                crossjoinextract &= tableresulttouse.QueryAxisObjects(0).GetExtractString(cpstringDimensionLevelMeasures(aux)) & "|"
                                                crossjoinextract &= "}|"
                                                crossjoinextract &= ")|"
                                            Next
                                        End If

                                End Select

                                ' The total set gets its own unique name from GetSetUniqueName,
                                ' and an empty name ends the command.
                                totallevelMDX &= "TotalSet"
                                totallevelMDX = GetSetUniqueName(totallevelMDX, tableresulttouse)

                                If totallevelMDX = "" Then
                                    Exit Sub
                                End If

                                ' When the row set was declared, the total set crosses it with the
                                ' kept hierarchies, so the sum covers every row member and every
                                ' combination of the other column hierarchies. Without axis 1, the
                                ' total set is just the crossjoin of the kept hierarchies.
                                If rowResultSetMDX <> "" AndAlso rowResultSetCaptionMDX <> "" Then
                                    totalsetMDX &= "SET|"
                                    totalsetMDX &= totallevelMDX & "|"
                                    totalsetMDX &= "AS|"
                                    totalsetMDX &= "'|"
                                    totalsetMDX &= "CrossJoin|"
                                    totalsetMDX &= "(|"
                                    totalsetMDX &= rowResultSetMDX & "|"
                                    totalsetMDX &= ",|"
                                    totalsetMDX &= crossjoinextract & "|"
                                    totalsetMDX &= ")|"
                                    totalsetMDX &= "'|"
                                Else
                                    totalsetMDX &= "SET|"
                                    totalsetMDX &= totallevelMDX & "|"
                                    totalsetMDX &= "AS|"
                                    totalsetMDX &= "'|"
                                    totalsetMDX &= crossjoinextract & "|"
                                    totalsetMDX &= "'|"
                                End If

                            End If
                        Else
                            ' With at most one hierarchy on the list, the tuple is the measure
                            ' alone and the total set is defined as the named row set.
                            ' rowResultSetMDX is filled only when axis 1 exists.
                            tupleMDX = "(" & uName & ")"

                            totallevelMDX &= "TotalSet"
                            totallevelMDX = GetSetUniqueName(totallevelMDX, tableresulttouse)

                            If totallevelMDX = "" Then
                                Exit Sub
                            End If

                            totalsetMDX &= "SET|"
                            totalsetMDX &= totallevelMDX & "|"
                            totalsetMDX &= "AS|"
                            totalsetMDX &= "'|"
                            totalsetMDX &= rowResultSetMDX & "|"
                            totalsetMDX &= "'|"
                        End If

                    ' The same steps as the onrows case with the axes exchanged: row hierarchies
                    ' come from ExtractRowDimensions, extracts are taken from axis 1, and the
                    ' column set is the partner in the total set.
                    Case QueryContext.TableAxisIndexEnum.oncolumns
                        Dim cpstringsDimension As New CPStrings
                        tableresulttouse.ExtractRowDimensions(cpstringsDimension, True)

                        If Not cpstringsDimension Is Nothing AndAlso cpstringsDimension.Count > 1 Then

                            Dim cpstringDimensionLevelMeasures As New CPStrings

                            ' The tuple is built as in the onrows case: the measure replaces its
                            ' own hierarchy, and every other row hierarchy contributes its
                            ' CurrentMember and is kept.
                            For aux As Integer = 0 To cpstringsDimension.Count - 1
                                If tupleMDX <> "" Then
                                    tupleMDX &= ","
                                End If
                                If Not dimensionObject.UniqueName.Equals(cpstringsDimension(aux)) Then
                                    tupleMDX &= cpstringsDimension(aux) & ".CurrentMember"
                                    cpstringDimensionLevelMeasures.Add(cpstringsDimension(aux))
                                Else
                                    tupleMDX &= uName
                                End If
                            Next

                            If tupleMDX <> "" Then
                                tupleMDX = "(" & tupleMDX & ")"
                            End If

                            ' The same left-nested CrossJoin of the kept hierarchies as above, but
                            ' each extract is taken from axis 1.
                            If cpstringDimensionLevelMeasures.Count > 0 Then
                                totalsetMDX = ""
                                Dim crossjoinextract As String = ""
                                Select Case cpstringDimensionLevelMeasures.Count
                                    Case 1
                                        crossjoinextract &= "{|"
                                        crossjoinextract &= tableresulttouse.QueryAxisObjects(1).GetExtractString(cpstringDimensionLevelMeasures(0)) & "|"
                                        crossjoinextract &= "}|"
                                    Case 2
                                        crossjoinextract &= "CrossJoin|"
                                        crossjoinextract &= "(|"
                                        crossjoinextract &= "{|"
                                        crossjoinextract &= tableresulttouse.QueryAxisObjects(1).GetExtractString(cpstringDimensionLevelMeasures(0)) & "|"
                                        crossjoinextract &= "}|"
                                        crossjoinextract &= ",|"
                                        crossjoinextract &= "{|"
                                        crossjoinextract &= tableresulttouse.QueryAxisObjects(1).GetExtractString(cpstringDimensionLevelMeasures(1)) & "|"
                                        crossjoinextract &= "}|"
                                        crossjoinextract &= ")|"
                                    Case Is > 2
                                        Dim crossextraextract As String = ""
                                        crossextraextract &= "CrossJoin|"
                                        crossextraextract &= "(|"
                                        crossextraextract &= "{|"
                                        crossextraextract &= tableresulttouse.QueryAxisObjects(1).GetExtractString(cpstringDimensionLevelMeasures(0)) & "|"
                                        crossextraextract &= "}|"
                                        crossextraextract &= ",|"
                                        crossextraextract &= "{|"
                                        crossextraextract &= tableresulttouse.QueryAxisObjects(1).GetExtractString(cpstringDimensionLevelMeasures(1)) & "|"
                                        crossextraextract &= "}|"
                                        crossextraextract &= ")|"

                                        Dim auxcount As Integer = cpstringDimensionLevelMeasures.Count - 3
                                        If auxcount >= 0 Then
                                            For aux As Integer = 2 To cpstringDimensionLevelMeasures.Count - 1
                                                crossjoinextract &= "CrossJoin|"
                                                crossjoinextract &= "(|"
                                            Next

                                            crossjoinextract &= crossextraextract

                                            For aux As Integer = 2 To cpstringDimensionLevelMeasures.Count - 1
                                                crossjoinextract &= ",|"
                                                crossjoinextract &= "{|"
                                                crossjoinextract &= tableresulttouse.QueryAxisObjects(1).GetExtractString(cpstringDimensionLevelMeasures(aux)) & "|"
                                                crossjoinextract &= "}|"
                                                crossjoinextract &= ")|"
                                            Next
                                        End If

                                End Select

                                totallevelMDX &= "TotalSet"
                                totallevelMDX = GetSetUniqueName(totallevelMDX, tableresulttouse)

                                If totallevelMDX = "" Then
                                    Exit Sub
                                End If

                                ' The total set crosses the column set declared above with the
                                ' kept row hierarchies, so the sum spans every column member and
                                ' every combination of the other row hierarchies.
                                If colResultSetMDX <> "" AndAlso colResultSetCaptionMDX <> "" Then
                                    totalsetMDX &= "SET|"
                                    totalsetMDX &= totallevelMDX & "|"
                                    totalsetMDX &= "AS|"
                                    totalsetMDX &= "'|"
                                    totalsetMDX &= "CrossJoin|"
                                    totalsetMDX &= "(|"
                                    totalsetMDX &= colResultSetMDX & "|"
                                    totalsetMDX &= ",|"
                                    totalsetMDX &= crossjoinextract & "|"
                                    totalsetMDX &= ")|"
                                    totalsetMDX &= "'|"
                                Else
                                    totalsetMDX &= "SET|"
                                    totalsetMDX &= totallevelMDX & "|"
                                    totalsetMDX &= "AS|"
                                    totalsetMDX &= "'|"
                                    totalsetMDX &= crossjoinextract & "|"
                                    totalsetMDX &= "'|"
                                End If

                            End If
                        Else
                            ' With at most one row hierarchy, the tuple is the measure alone and
                            ' the total set is the named column set.
                            tupleMDX = "(" & uName & ")"

                            totallevelMDX &= "TotalSet"
                            totallevelMDX = GetSetUniqueName(totallevelMDX, tableresulttouse)

                            If totallevelMDX = "" Then
                                Exit Sub
                            End If

                            totalsetMDX &= "SET|"
                            totalsetMDX &= totallevelMDX & "|"
                            totalsetMDX &= "AS|"
                            totalsetMDX &= "'|"
                            totalsetMDX &= colResultSetMDX & "|"
                            totalsetMDX &= "'|"
                        End If
                End Select

                ' In designer mode the command does not run a query. The flag is cleared first,
                ' the request is passed to DesignerCommandClick under the name PercentInSet with
                ' the measure's unique name and caption, and the sets built so far are discarded.
                ' A failure there is reported, and the command still ends.
                CheckForDesigner()
                If IsItDesigner Then
                    Try
                        IsItDesigner = False
                        Me.DesignerCommandClick(sender, Nothing, "PercentInSet", False, uName, Nothing, "", caption, Nothing, Nothing)
                    Catch ex As Exception
                        GarroTix.Orion.Utility.E(ex)
                    End Try
                    Exit Sub
                End If

                ' The calculated measure divides the tuple value by the sum of the measure over
                ' the total set. A zero sum yields NULL, and a zero tuple value also yields NULL
                ' rather than 0%. Example: a tuple value of 25 and a set sum of 200 give 0.125,
                ' shown as 12.5% through FORMAT_STRING 'PERCENT'. TUPLE_|, TOTAL_SET_| and
                ' MEASURE_| are placeholders filled below.
                calculatemeasureMDX &= "'|"
                calculatemeasureMDX &= "IIF(SUM(TOTAL_SET_|,MEASURE_|)<>0,IIF(TUPLE_| = 0,NULL,TUPLE_| / SUM(TOTAL_SET_|,MEASURE_|)),NULL)"
                calculatemeasureMDX &= "'|"
                calculatemeasureMDX &= ",FORMAT_STRING='PERCENT'|"

                ' The total set name and the tuple are both present when a branch above produced
                ' them. Replace substitutes every occurrence, so the two SUM calls and the two
                ' tuple uses receive identical text.
                If totallevelMDX <> "" AndAlso tupleMDX <> "" Then
                    calculatemeasureMDX = Replace(calculatemeasureMDX, "MEASURE_|", uName)
                    calculatemeasureMDX = Replace(calculatemeasureMDX, "TOTAL_SET_|", totallevelMDX)
                    calculatemeasureMDX = Replace(calculatemeasureMDX, "TUPLE_|", tupleMDX)
                Else
                    ' This fallback runs when no total set name was produced above. The sum then
                    ' runs over a newly declared set holding a whole axis text, and the tuple is
                    ' the current member of the measure's hierarchy.
                    Select Case measureInternalTableAxisIndex
                        Case QueryContext.TableAxisIndexEnum.onrows
                            ' For onrows the fallback needs axis 1, and without it the command
                            ' ends. The new set takes a unique name derived from the row-set base
                            ' name and is defined by the axis 1 text.
                            If rowResultSetCaption = "" Then Exit Sub

                            totallevelMDX &= "CubePlayerRowSet"
                            totallevelMDX = GetSetUniqueName(totallevelMDX, tableresulttouse)
                            If totallevelMDX = "" Then
                                Exit Sub
                            End If

                            totalsetMDX &= "SET|"
                            totalsetMDX &= totallevelMDX & "|"
                            totalsetMDX &= "AS|"
                            totalsetMDX &= "'|"
                            totalsetMDX &= rowResultSetCaption & "|"
                            totalsetMDX &= "'|"

                            tupleMDX = "(" & dimensionObject.UniqueName & ".CurrentMember)"

                            calculatemeasureMDX = Replace(calculatemeasureMDX, "MEASURE_|", uName)
                            calculatemeasureMDX = Replace(calculatemeasureMDX, "TOTAL_SET_|", totallevelMDX)
                            calculatemeasureMDX = Replace(calculatemeasureMDX, "TUPLE_|", tupleMDX)
                        ' For oncolumns the fallback set is defined by the axis 0 text, under a
                        ' unique name derived from the column-set base name.
                        Case QueryContext.TableAxisIndexEnum.oncolumns
                            totallevelMDX &= "CubePlayerColumnSet"
                            totallevelMDX = GetSetUniqueName(totallevelMDX, tableresulttouse)
                            If totallevelMDX = "" Then
                                Exit Sub
                            End If

                            totalsetMDX &= "SET|"
                            totalsetMDX &= totallevelMDX & "|"
                            totalsetMDX &= "AS|"
                            totalsetMDX &= "'|"
                            totalsetMDX &= rowClause & "|"
                            totalsetMDX &= "'|"

                            tupleMDX = "(" & dimensionObject.UniqueName & ".CurrentMember)"

                            calculatemeasureMDX = Replace(calculatemeasureMDX, "MEASURE_|", uName)
                            calculatemeasureMDX = Replace(calculatemeasureMDX, "TOTAL_SET_|", totallevelMDX)
                            calculatemeasureMDX = Replace(calculatemeasureMDX, "TUPLE_|", tupleMDX)
                    End Select

                End If


                ' The new member's caption is the measure caption plus ' % mSet', made unique
                ' inside [Measures] by GetMemberUniqueName. An empty answer ends the command.
                caption &= " % mSet"
                caption = GetMemberUniqueName("[Measures]", caption, tableresulttouse)
                If caption = "" Then Exit Sub

                ' Prefixing MEMBER name AS turns the template into a full calculated-member
                ' definition for the WITH block.
                calculatemeasureMDX = "MEMBER|" & caption & "|AS|" & calculatemeasureMDX

                Dim measureContainer As String = ""
                ' The measure list keeps the table's own order and inserts the new member right
                ' after the chosen measure, so the percentage sits beside its source. Example:
                ' measures [A], [B], [C] with [B] chosen give [A],[B],new,[C]. If the chosen
                ' measure is not in the list, the new member is not placed on any axis.
                For Each cpMeasure As QueryContext.QueryMeasure In tableresulttouse.QueryMeasures
                    If measureContainer <> "" Then
                        measureContainer &= ",|"
                    End If
                    measureContainer &= cpMeasure.MeasureName
                    If cpMeasure.MeasureName.Equals(uName) Then
                        measureContainer &= ",|"
                        measureContainer &= caption
                    End If
                Next

                Dim withcolClause As String = ""

                Dim withrowClause As String = ""

                ' The axis that lists the measure's hierarchy is rebuilt with the measure list at
                ' that hierarchy's position. The other axis reuses its named set, keeping the
                ' table's NON EMPTY setting and DIMENSION PROPERTIES.
                Select Case measureInternalTableAxisIndex
                    Case QueryContext.TableAxisIndexEnum.onrows
                        ' For onrows, axis 1 is the named row set, present only when axis 1
                        ' exists. NON EMPTY is kept when the table defined it on rows.
                        If rowResultSetCaption <> "" Then
                            withrowClause = ""
                            If tableresulttouse.IsNonEmptyDefinedOnRow Then
                                withrowClause &= "NON EMPTY|"
                            End If

                            withrowClause &= rowResultSetMDX

                            If rowClauseProperties <> "" Then

                                withrowClause &= "DIMENSION PROPERTIES|"
                                withrowClause &= rowClauseProperties
                                withrowClause &= "|"
                            End If
                        End If

                        ' Axis 0 is then rebuilt from the column hierarchies, with the measure
                        ' list in place of the measure's hierarchy.
                        If rowClause <> "" AndAlso measureContainer <> "" Then

                            Dim cpstringscolDimensions As New CPStrings
                            tableresulttouse.ExtractColumnDimensions(cpstringscolDimensions, True)

                            withcolClause = ""
                            If Not (cpstringscolDimensions Is Nothing OrElse cpstringscolDimensions.Count <= 0) Then
                                If tableresulttouse.IsNonEmptyDefinedOnColumn Then withcolClause &= "NON EMPTY|"

                                Dim aux As Integer

                                ' With a single hierarchy, axis 0 is just the measure list.
                                Select Case cpstringscolDimensions.Count
                                    Case 1
                                        withcolClause &= "{|"
                                        withcolClause &= measureContainer & "|"
                                        withcolClause &= "}|"

                                    Case 2
                                        withcolClause &= "CrossJoin|"
                                        withcolClause &= "(|"

                                        ' aux ends at the position of the measure's hierarchy, or
                                        ' at Count when that hierarchy is absent. Position 0 puts
                                        ' the measure list first and the extract of the last
                                        ' hierarchy second. Any other value, including not found,
                                        ' puts the first hierarchy's extract first and the
                                        ' measures second.
                                        For aux = 0 To cpstringscolDimensions.Count - 1
                                            If cpstringscolDimensions.Item(aux).Equals(dimensionObject.UniqueName) Then Exit For
                                        Next

                                        If aux = 0 Then
                                            withcolClause &= "{|"
                                            withcolClause &= measureContainer & "|"
                                            withcolClause &= "}|"
                                            withcolClause &= ",|"
                                            withcolClause &= tableresulttouse.QueryAxisObjects(0).GetExtractString(cpstringscolDimensions(cpstringscolDimensions.Count - 1))
                                        Else
                                            withcolClause &= tableresulttouse.QueryAxisObjects(0).GetExtractString(cpstringscolDimensions(0))
                                            withcolClause &= ",|"
                                            withcolClause &= "{|"
                                            withcolClause &= measureContainer & "|"
                                            withcolClause &= "}|"
                                        End If

                                        withcolClause &= ")|"

                                    Case Is > 2

                                        ' With three or more hierarchies the search is repeated.
                                        ' Position 0 crosses the measures with one extract of
                                        ' hierarchies 1 to n-1 joined by commas. The last position
                                        ' crosses one extract of hierarchies 0 to n-2 with the
                                        ' measures. Any other value, including not found, builds a
                                        ' left-nested chain of single extracts.
                                        For aux = 0 To cpstringscolDimensions.Count - 1
                                            If cpstringscolDimensions.Item(aux).Equals(dimensionObject.UniqueName) Then Exit For
                                        Next

                                        Dim extractString As String = ""
                                        Dim toconsider As Boolean = True

                                        ' toconsider is always True, so this test reads as aux =
                                        ' 0, and the ElseIf below reads as aux being the last
                                        ' position.
                                        If toconsider = (aux = 0) Then
                                            withcolClause &= "CrossJoin|"
                                            withcolClause &= "(|"
                                            withcolClause &= "{|"
                                            withcolClause &= measureContainer & "|"
                                            withcolClause &= "}|"
                                            withcolClause &= ",|"
                                            For auxelement As Integer = 1 To cpstringscolDimensions.Count - 1
                                                If extractString <> "" Then extractString &= ","
                                                extractString &= cpstringscolDimensions(auxelement)
                                            Next
                                            withcolClause &= tableresulttouse.QueryAxisObjects(0).GetExtractString(extractString)
                                            withcolClause &= ")|"
                                        ElseIf toconsider = (aux = cpstringscolDimensions.Count - 1) Then
                                            withcolClause &= "CrossJoin|"
                                            withcolClause &= "(|"
                                            For auxelement As Integer = 0 To cpstringscolDimensions.Count - 2
                                                If extractString <> "" Then extractString &= ","
                                                extractString &= cpstringscolDimensions(auxelement)
                                            Next
                                            withcolClause &= tableresulttouse.QueryAxisObjects(0).GetExtractString(extractString)
                                            withcolClause &= ",|"
                                            withcolClause &= "{|"
                                            withcolClause &= measureContainer & "|"
                                            withcolClause &= "}|"
                                            withcolClause &= ")|"
                                        Else

                                            ' Middle position: the innermost CrossJoin pairs
                                            ' hierarchy 0 with the measures when aux is 1, and
                                            ' otherwise with hierarchy 1. The loop below appends
                                            ' hierarchies 2 to n-1, putting the measures in place
                                            ' of the matching one. Example with 4 hierarchies and
                                            ' aux 2:
                                            ' CrossJoin(CrossJoin(CrossJoin(E0,E1),{measures}),E3).
                                            Dim extractExtractString As String = ""
                                            extractExtractString &= "CrossJoin|"
                                            extractExtractString &= "(|"
                                            extractExtractString &= tableresulttouse.QueryAxisObjects(0).GetExtractString(cpstringscolDimensions.Item(0))
                                            extractExtractString &= ",|"
                                            If aux = 1 Then
                                                extractExtractString &= "{|"
                                                extractExtractString &= measureContainer & "|"
                                                extractExtractString &= "}|"
                                            Else
                                                extractExtractString &= tableresulttouse.QueryAxisObjects(0).GetExtractString(cpstringscolDimensions.Item(1))
                                            End If

                                            extractExtractString &= ")|"

                                            Dim auxcount As Integer = cpstringscolDimensions.Count - 3
                                            If auxcount >= 0 Then
                                                For auxelement As Integer = 2 To cpstringscolDimensions.Count - 1
                                                    withcolClause &= "CrossJoin|"
                                                    withcolClause &= "(|"
                                                Next

                                                withcolClause &= extractExtractString
                                                For auxelement As Integer = 2 To cpstringscolDimensions.Count - 1
                                                    extractString = cpstringscolDimensions(auxelement)
                                                    withcolClause &= ",|"
                                                    If extractString.Equals(dimensionObject.UniqueName) Then
                                                        withcolClause &= "{|"
                                                        withcolClause &= measureContainer & "|"
                                                        withcolClause &= "}|"
                                                    Else
                                                        withcolClause &= tableresulttouse.QueryAxisObjects(0).GetExtractString(extractString)
                                                    End If
                                                    withcolClause &= ")|"
                                                Next
                                            End If

                                        End If

                                    Case Else
                                        'Nothing to do
                                End Select

                                ' The axis 0 DIMENSION PROPERTIES list is appended only when a
                                ' clause was actually built.
                                If withcolClause <> "" AndAlso firstdimensionlevelMDX <> "" Then

                                    withcolClause &= "DIMENSION PROPERTIES|"
                                    withcolClause &= firstdimensionlevelMDX
                                    withcolClause &= "|"
                                End If

                            End If


                        End If

                    ' For oncolumns the roles swap. Axis 0 is the named column set with its NON
                    ' EMPTY setting and properties, and axis 1 is rebuilt from the row hierarchies
                    ' with the measure list at the measure hierarchy's position.
                    Case QueryContext.TableAxisIndexEnum.oncolumns
                        If rowClause <> "" Then
                            withcolClause = ""
                            If tableresulttouse.IsNonEmptyDefinedOnColumn Then
                                withcolClause &= "NON EMPTY|"
                            End If

                            withcolClause &= colResultSetMDX

                            If firstdimensionlevelMDX <> "" Then

                                withcolClause &= "DIMENSION PROPERTIES|"
                                withcolClause &= firstdimensionlevelMDX
                                withcolClause &= "|"
                            End If
                        End If

                        ' Axis 1 is rebuilt only when the table has an axis 1 and a non-empty
                        ' measure list; otherwise the query has axis 0 alone.
                        If rowResultSetCaption <> "" AndAlso measureContainer <> "" Then

                            Dim cpstringsRowDimensions As New CPStrings
                            tableresulttouse.ExtractRowDimensions(cpstringsRowDimensions, True)


                            withrowClause = ""
                            If Not (cpstringsRowDimensions Is Nothing OrElse cpstringsRowDimensions.Count <= 0) Then
                                If tableresulttouse.IsNonEmptyDefinedOnRow Then
                                    withrowClause &= "NON EMPTY|"
                                End If

                                Dim aux As Integer

                                ' The measure list is placed by the same position rules as in the
                                ' onrows case above, with every extract taken from axis 1.
                                Select Case cpstringsRowDimensions.Count
                                    Case 1
                                        withrowClause &= "{|"
                                        withrowClause &= measureContainer & "|"
                                        withrowClause &= "}|"

                                    Case 2
                                        withrowClause &= "CrossJoin|"
                                        withrowClause &= "(|"

                                        For aux = 0 To cpstringsRowDimensions.Count - 1
                                            If cpstringsRowDimensions.Item(aux).Equals(dimensionObject.UniqueName) Then Exit For
                                        Next

                                        If aux = 0 Then
                                            withrowClause &= "{|"
                                            withrowClause &= measureContainer & "|"
                                            withrowClause &= "}|"
                                            withrowClause &= ",|"
                                            withrowClause &= tableresulttouse.QueryAxisObjects(1).GetExtractString(cpstringsRowDimensions(cpstringsRowDimensions.Count - 1))
                                        Else
                                            withrowClause &= tableresulttouse.QueryAxisObjects(1).GetExtractString(cpstringsRowDimensions(0))
                                            withrowClause &= ",|"
                                            withrowClause &= "{|"
                                            withrowClause &= measureContainer & "|"
                                            withrowClause &= "}|"
                                        End If

                                        withrowClause &= ")|"

                                    Case Is > 2

                                        For aux = 0 To cpstringsRowDimensions.Count - 1
                                            If cpstringsRowDimensions.Item(aux).Equals(dimensionObject.UniqueName) Then Exit For
                                        Next

                                        Dim extractString As String = ""
                                        Dim toconsider As Boolean = True

                                        If toconsider = (aux = 0) Then
                                            withrowClause &= "CrossJoin|"
                                            withrowClause &= "(|"
                                            withrowClause &= "{|"
                                            withrowClause &= measureContainer & "|"
                                            withrowClause &= "}|"
                                            withrowClause &= ",|"
                                            For auxelement As Integer = 1 To cpstringsRowDimensions.Count - 1
                                                If extractString <> "" Then extractString &= ","
                                                extractString &= cpstringsRowDimensions(auxelement)
                                            Next
                                            withrowClause &= tableresulttouse.QueryAxisObjects(1).GetExtractString(extractString)
                                            withrowClause &= ")|"
                                        ElseIf toconsider = (aux = cpstringsRowDimensions.Count - 1) Then
                                            withrowClause &= "CrossJoin|"
                                            withrowClause &= "(|"
                                            For auxelement As Integer = 0 To cpstringsRowDimensions.Count - 2
                                                If extractString <> "" Then extractString &= ","
                                                extractString &= cpstringsRowDimensions(auxelement)
                                            Next
                                            withrowClause &= tableresulttouse.QueryAxisObjects(1).GetExtractString(extractString)
                                            withrowClause &= ",|"
                                            withrowClause &= "{|"
                                            withrowClause &= measureContainer & "|"
                                            withrowClause &= "}|"
                                            withrowClause &= ")|"
                                        Else

                                            Dim extractExtractString As String = ""
                                            extractExtractString &= "CrossJoin|"
                                            extractExtractString &= "(|"
                                            extractExtractString &= tableresulttouse.QueryAxisObjects(1).GetExtractString(cpstringsRowDimensions.Item(0))
                                            extractExtractString &= ",|"
                                            If aux = 1 Then
                                                extractExtractString &= "{|"
                                                extractExtractString &= measureContainer & "|"
                                                extractExtractString &= "}|"
                                            Else
                                                extractExtractString &= tableresulttouse.QueryAxisObjects(1).GetExtractString(cpstringsRowDimensions.Item(1))
                                            End If

                                            extractExtractString &= ")|"

                                            Dim auxcount As Integer = cpstringsRowDimensions.Count - 3
                                            If auxcount >= 0 Then
                                                For auxelement As Integer = 2 To cpstringsRowDimensions.Count - 1
                                                    withrowClause &= "CrossJoin|"
                                                    withrowClause &= "(|"
                                                Next

                                                withrowClause &= extractExtractString
                                                For auxelement As Integer = 2 To cpstringsRowDimensions.Count - 1
                                                    extractString = cpstringsRowDimensions(auxelement)
                                                    withrowClause &= ",|"
                                                    If extractString.Equals(dimensionObject.UniqueName) Then
                                                        withrowClause &= "{|"
                                                        withrowClause &= measureContainer & "|"
                                                        withrowClause &= "}|"
                                                    Else
                                                        withrowClause &= tableresulttouse.QueryAxisObjects(1).GetExtractString(extractString)
                                                    End If
                                                    withrowClause &= ")|"
                                                Next
                                            End If

                                        End If

                                    Case Else
                                        'Nothing to do
                                End Select

                                ' The axis 1 DIMENSION PROPERTIES list is appended only when a row
                                ' clause was built.
                                If withrowClause <> "" AndAlso rowClauseProperties <> "" Then

                                    withrowClause &= "DIMENSION PROPERTIES|"
                                    withrowClause &= rowClauseProperties
                                    withrowClause &= "|"
                                End If

                            End If


                        End If
                End Select

                ' A query needs axis 0, so nothing runs when no column hierarchies or no measures
                ' left that clause empty.
                If withcolClause = "" Then Exit Sub

                ' The WITH block lists the table's own WITH clause first, then the row set, column
                ' set and total set, and finally the calculated member, so each named set comes
                ' ahead of the definitions that refer to it. The word WITH is written once, by
                ' whichever part comes first.
                Dim WithMdx As String = ""

                If tableresulttouse.WithClause <> "" Then
                    WithMdx &= "WITH|" & tableresulttouse.WithClause & "|"
                End If

                If rowResultSetCaptionMDX <> "" Then
                    If WithMdx = "" Then WithMdx &= "WITH|"
                    WithMdx &= rowResultSetCaptionMDX & "|"
                End If

                If colResultSetCaptionMDX <> "" Then
                    If WithMdx = "" Then WithMdx &= "WITH|"
                    WithMdx &= colResultSetCaptionMDX & "|"
                End If

                If totalsetMDX <> "" Then
                    If WithMdx = "" Then WithMdx &= "WITH|"
                    WithMdx &= totalsetMDX & "|"
                End If

                If measureReference <> "" Then
                    If WithMdx = "" Then WithMdx &= "WITH|"
                    WithMdx &= measureReference & "|"
                End If

                If calculatemeasureMDX <> "" Then
                    If WithMdx = "" Then WithMdx &= "WITH|"
                    WithMdx &= calculatemeasureMDX & "|"
                End If

                If WithMdx <> "" Then
                    ' GetWithMdx receives the assembled block, and its result replaces the block.
                    WithMdx = GetWithMdx(WithMdx)
                End If


                ' The SELECT puts the axis 0 clause first, then the axis 1 clause when one exists,
                ' the cube name, and the table's WHERE clause when it has one.
                WithMdx &= "SELECT|"
                WithMdx &= withcolClause & "|"
                WithMdx &= "ON AXIS(0)|"

                If withrowClause <> "" Then
                    WithMdx &= ",|"
                    WithMdx &= withrowClause & "|"
                    WithMdx &= "ON AXIS(1)|"
                End If

                WithMdx &= "FROM|"
                WithMdx &= tableresulttouse.CubeName & "|"
                If tableresulttouse.WhereClause <> "" Then
                    WithMdx &= "WHERE|" & tableresulttouse.WhereClause
                End If

                ' OptimizeMdxCommand rewrites the whole command. CELL PROPERTIES is appended
                ' afterwards on its own lines, so it reaches the query exactly as the table holds
                ' it.
                WithMdx = CommonRoutines.OptimizeMdxCommand(WithMdx)

                If tableresulttouse.CellPropertiesClause <> "" Then
                    WithMdx &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & tableresulttouse.CellPropertiesClause
                End If

                ' The previous internal base query is dropped, and a new history entry of type
                ' PercentInSet takes its place under the parent of the current histories.
                If Not mvarQueryInternalBase Is Nothing Then
                    mvarQueryInternalBase = Nothing
                End If

                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.drttosPercentInSet)
                ' ShortName strips [Measures], dots and brackets from the unique name. Example:
                ' [Measures].[Sales Amount] becomes Sales Amount, and FriendlyName becomes the
                ' localized label followed by (Sales Amount).
                mvarQueryInternalBase.ShortName = Replace(uName, "[Measures]", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
                mvarQueryInternalBase.ItemUniqueName = uName
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_PERCENT_IN_SET_CALCULATIONS & "(" & mvarQueryInternalBase.ShortName & ")"

                ' When TestingMod_SumAndAverage is set and table operations exist, the command
                ' just built is stored in the style and in TableOperationsBaseMDX before
                ' AdditionalRowsAndColumnsCalculation adds the operations to it. The stored text
                ' is what the check near the start reads on the next run, so the next query is
                ' rebuilt from this command without the operation rows.
                If TestingMod_SumAndAverage Then
                    If tableresulttouse.TableOperationsList.Count > 0 Then
                        Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", WithMdx)
                        Me.TableOperationsBaseMDX = WithMdx

                        WithMdx = AdditionalRowsAndColumnsCalculation(sender, e, tableresulttouse, WithMdx)
                    End If
                End If

                ' Only a non-empty command is run, and the False argument is passed to
                ' ExecuteInternalQuery as is.
                If WithMdx <> "" Then
                    Me.ExecuteInternalQuery(WithMdx, False)
                End If
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try

        End Sub

#End Region


    End Class

End Namespace
