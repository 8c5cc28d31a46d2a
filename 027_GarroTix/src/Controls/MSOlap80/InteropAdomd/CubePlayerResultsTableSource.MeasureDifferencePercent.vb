' Adds a calculated percentage-difference measure to the current cube result table and reruns the
' query with it. The clicked menu item's Tag gives the hierarchy to compare along, and its parent
' item's Tag gives the source measure, as either a parsed table member or an ADOMD member. From
' these the handler builds an MDX statement with three parts: a named set extracted from the
' result axis, a calculated member that compares each member's value with the previous member's
' value in that set, and a rebuilt axis that places the new member right after its source measure.
' The statement is recorded as an internal query history entry, optionally rewritten for sum and
' average rows, then run with ExecuteInternalQuery. In the designer the command goes to
' DesignerCommandClick instead.
Option Strict Off
Option Explicit On

Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Security.Permissions
Imports System.Data.SqlClient
Imports Microsoft.Win32

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Ribbon

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Utils
Imports GarroTix.Messengers.MessagingSystem
Imports GarroTix.Orion.Utility
Imports GarroTix.Common
Imports GarroTix.Strings

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.Base.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStrings

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

#Region "Measure Difference Calculations Functionality"

        ''' <summary>
        ''' Sealed override of the base table source's handler, raised by a menu item under a
        ''' measure member's context item. On any missing or unsuitable input it returns without
        ''' changing anything. Exceptions in the main work are passed to GarroTix.Orion.Utility.E
        ''' and are not rethrown.
        ''' </summary>
        Protected Overloads NotOverridable Overrides Sub OnMeasureDifferencePercent(ByVal sender As Object,
                                                                     ByVal e As System.EventArgs)


            ' These four values are filled from the measure member. The later guard returns if any
            ' of them is still at its starting value, so an unrecognised Tag type ends the
            ' handler.
            Dim mdxMeasure As String = ""
            Dim captionMeasure As String = ""
            Dim setName As String = ""
            ' -1 is the "not found" marker for the axis. It is tested before any query text is
            ' built.
            Dim axisIndex As TableAxisIndexEnum = -1

            Dim measureHeirarchy As Heirarchy = Nothing

            ' A null sender matches this branch, which is empty, so the handler does nothing.
            If (sender Is Nothing) Then

            ElseIf ((sender.GetType Is GetType(ToolStripMenuItem)) = False) Then
                Return
            Else

                ' Option Strict Off lets the Object sender be assigned here without a cast. The
                ' exact-type test above ensures the conversion succeeds; subclasses of
                ' ToolStripMenuItem were already rejected because the test uses Is on GetType.
                Dim miAs As ToolStripMenuItem = sender
                If (miAs Is Nothing) Then
                    Return
                ElseIf (miAs.Tag Is Nothing) Then
                    Return
                ElseIf ((miAs.Tag.GetType Is GetType(Heirarchy)) = False) Then
                    Return
                ElseIf (miAs.OwnerItem Is Nothing) Then
                    Return
                ElseIf (miAs.OwnerItem.Tag Is Nothing) Then
                    Return
                Else

                    Try

                        ' Select Case True runs the first Case whose type test holds. A Tag of any
                        ' other type falls through both Cases and is rejected by the guard that
                        ' follows.
                        Select Case True
                            ' Exact type match on the parsed member. Its level must be a measure
                            ' level, and the axis comes from the member itself.
                            Case miAs.OwnerItem.Tag.GetType Is GetType(QueryTableParserMember)
                                Dim qtpm As QueryTableParserMember = miAs.OwnerItem.Tag
                                If (qtpm Is Nothing) Then
                                    Return
                                ElseIf (qtpm.Level Is Nothing) Then
                                    Return
                                ElseIf (qtpm.Level.IsMeasureLevel = False) Then
                                    Return
                                Else
                                    mdxMeasure = qtpm.UniqueName
                                    captionMeasure = qtpm.Caption
                                    measureHeirarchy = qtpm.Level.Heirarchy
                                    axisIndex = qtpm.TableAxisIndex
                                End If

                            ' For a raw ADOMD member the level is not attached, so it is looked up
                            ' in the selected cube by the member's level name. The axis is worked
                            ' out from the member by GetTableAxisIndex.
                            Case miAs.OwnerItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                                Dim cpMember As Microsoft.AnalysisServices.AdomdClient.Member = miAs.OwnerItem.Tag
                                If (cpMember Is Nothing) Then
                                    Return
                                Else
                                    Dim cpLevel As Level = Nothing
                                    cpLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(cpMember.LevelName)
                                    If (cpLevel Is Nothing) Then
                                        Return
                                    ElseIf (cpLevel.IsMeasureLevel = False) Then
                                        Return
                                    Else
                                        mdxMeasure = cpMember.UniqueName
                                        captionMeasure = cpMember.Caption
                                        measureHeirarchy = cpLevel.Heirarchy
                                        axisIndex = GetTableAxisIndex(cpMember)
                                    End If
                                End If

                        End Select

                        ' All four values must be set before any MDX is built; an empty unique
                        ' name or caption would produce an invalid member definition.
                        If (measureHeirarchy Is Nothing) Then
                            Return
                        ElseIf (mdxMeasure = "") Then
                            Return
                        ElseIf (captionMeasure = "") Then
                            Return
                        ElseIf (axisIndex = -1) Then
                            Return
                        Else
                            ' CheckForDesigner sets IsItDesigner. In design mode the flag is
                            ' cleared before forwarding the "DiffPercent" command with the measure
                            ' name and caption, and the handler returns without querying.
                            CheckForDesigner()
                            If (IsItDesigner = True) Then
                                Try
                                    IsItDesigner = False
                                    DesignerCommandClick(sender, Nothing, "DiffPercent", False, mdxMeasure, Nothing, "", captionMeasure, Nothing, Nothing)
                                Catch ex As Exception
                                    GarroTix.Orion.Utility.E(ex)
                                End Try
                                Return
                            End If
                        End If

                        ' When table operations (sums and averages) are active and a base MDX was
                        ' saved, the new query is built from that saved base instead of from the
                        ' displayed result, which already includes the added totals.
                        Dim tableResult As QueryTableResult
                        If (QueryTableResult.TableOperationsList.Count > 0) AndAlso (String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) = False) Then
                            Dim srcMdx As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                            Dim selectedCube As Cube = QueryTableResult.SelectedCube
                            ' The rebuilt result reuses the current cube, the row and column query
                            ' hierarchies, the display mode and the operations list, so only the
                            ' MDX source changes.
                            tableResult = New QueryTableResult(selectedCube, srcMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                            tableResult.DisplayMode = QueryTableResult.DisplayMode
                            tableResult.TableOperationsList = QueryTableResult.TableOperationsList
                            Try
                                ' Measures whose captions contain SUMA_STRING or AVG_STRING are
                                ' left out so that generated total measures are not carried into
                                ' the new query. An exception here leaves only the measures copied
                                ' so far.
                                For Each qm As QueryMeasure In QueryTableResult.QueryMeasures
                                    If (qm.MeasureCaption.Contains(SUMA_STRING) = False AndAlso qm.MeasureCaption.Contains(AVG_STRING) = False) Then
                                        tableResult.QueryMeasures.Add(qm)
                                    End If
                                Next
                            Catch ex As Exception

                            End Try
                        Else
                            ' With no active operations, the displayed result object itself
                            ' supplies the axes, measures and clauses.
                            tableResult = QueryTableResult
                        End If

                        ' The calculated member body uses MEASURE_|, DIMENSION_| and SET_| as
                        ' placeholders, which are replaced below once each value is known. The '|'
                        ' marks the break between fragments throughout the query text.
                        setName &= "'|"
                        ' Rank is 1-based and Item is 0-based, so Item(Rank-1) is the current
                        ' member and Item(Rank-2) is the one before it. If the previous value is 0
                        ' the result is NULL instead of a division by zero.
                        setName &= "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0,NULL,|"
                        ' The result is current divided by previous, minus 1. For example,
                        ' previous 120 and current 150 give 150/120-1 = 0.25, shown as 25% by the
                        ' PERCENT format string.
                        setName &= "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|)/|"
                        setName &= "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)-1)))|"
                        setName &= "'|"
                        setName &= ", FORMAT_STRING='PERCENT'|"
                        setName = Replace(setName, "MEASURE_|", mdxMeasure)
                        ' The suffix sets the visible caption. GetMemberUniqueName then turns it
                        ' into a name under [Measures], taking the existing result into account;
                        ' an empty return stops the handler.
                        captionMeasure &= " Diff-%"

                        captionMeasure = GetMemberUniqueName("[Measures]", captionMeasure, tableResult)
                        If (captionMeasure = "") Then Return

                        Dim dimName As String = ""
                        ' The hierarchy picked in the menu is the one whose CurrentMember is
                        ' ranked in the set, and the same name is passed to Extract below.
                        dimName = CType(miAs.Tag, Heirarchy).UniqueName
                        If (dimName = "") Then Return

                        setName = Replace(setName, "DIMENSION_|", dimName)

                        Dim withClause As String = ""
                        Dim setUniqueName As String = ""
                        ' The named set holds the chosen hierarchy's members as they appear on the
                        ' measure's own axis: Axis(0) for a column measure and Axis(1) for a row
                        ' measure. GetSetUniqueName supplies a name for it, and an empty result
                        ' stops the handler.
                        Select Case axisIndex
                            Case TableAxisIndexEnum.TableAxisColumn
                                setUniqueName &= "CubePlayerColumnDifferenceSet"
                                setUniqueName = GetSetUniqueName(setUniqueName, tableResult)
                                If (setUniqueName = "") Then Return

                                withClause &= "SET|"
                                withClause &= setUniqueName & "|"
                                withClause &= "AS|"
                                withClause &= "'|"
                                ' Extract projects the tuples on axis 0 onto the single dimension,
                                ' so the set's order follows the current column layout and Rank
                                ' matches the displayed sequence.
                                withClause &= "Extract (Axis(0) , " & dimName & ")|"
                                withClause &= "'|"

                            Case TableAxisIndexEnum.TableAxisRow
                                setUniqueName &= "CubePlayerRowDifferenceSet"
                                setUniqueName = GetSetUniqueName(setUniqueName, tableResult)
                                If (setUniqueName = "") Then Return

                                withClause &= "SET|"
                                withClause &= setUniqueName & "|"
                                withClause &= "AS|"
                                withClause &= "'|"
                                ' Same set definition as for columns, taken from axis 1 so that
                                ' ranking follows the row order.
                                withClause &= "Extract ( Axis(1) , " & dimName & ")|"
                                withClause &= "'|"

                        End Select

                        ' SET_| can only be replaced now, because the set name depends on which
                        ' axis branch ran.
                        setName = Replace(setName, "SET_|", setUniqueName)

                        ' Wraps the formula as a calculated member named by the unique caption,
                        ' giving MEMBER name AS '...' , FORMAT_STRING='PERCENT'.
                        setName = "MEMBER|" + captionMeasure + "|AS|" + setName

                        Dim setOnColumn As String = ""
                        Dim setOnRow As String = ""
                        Dim selectOnColumn As String = ""
                        Dim selectOnRow As String = ""
                        Dim selectedMeasures As String
                        Dim alternateMdx As String = ""

                        Dim cpQueryHeirarchiesList As CPStrings = New CPStrings()

                        ' Each axis is split into its set text without DIMENSION PROPERTIES and
                        ' the properties list alone. One axis is used unchanged; the other is
                        ' rebuilt around the new measure.
                        If (tableResult.QueryAxisObjects.Count > 0) Then
                            setOnColumn = tableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                            selectOnColumn &= tableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
                        End If
                        If (tableResult.QueryAxisObjects.Count > 1) Then
                            setOnRow = tableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                            selectOnRow &= tableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
                        End If

                        ' Builds the measure list in the original order and inserts the new member
                        ' right after its source. For example, [A],[B],[C] with source [B] gives
                        ' [A], [B], the new member, [C].
                        selectedMeasures = ""
                        For Each qMeasure As QueryMeasure In tableResult.QueryMeasures
                            If (selectedMeasures <> "") Then
                                selectedMeasures &= ",|"
                            End If
                            selectedMeasures &= qMeasure.MeasureName
                            If (qMeasure.MeasureName.Equals(mdxMeasure)) Then
                                selectedMeasures &= ",|"
                                selectedMeasures &= captionMeasure
                            End If
                        Next

                        Dim areaExtract As String = ""
                        Dim alternateAxisCommand As String = ""

                        ' Exactly one axis is rebuilt, the one holding the measure. The other
                        ' keeps its set, its NON EMPTY flag and its dimension properties. Any
                        ' other axis value leaves areaExtract empty and ends the handler below.
                        Select Case axisIndex
                            Case TableAxisIndexEnum.TableAxisColumn
                                ' The measure is on columns, so the row axis is copied unchanged
                                ' into the second-axis clause.
                                If (setOnRow <> "") Then
                                    alternateAxisCommand = ""
                                    If (tableResult.IsNonEmptyDefinedOnRow = True) Then alternateAxisCommand &= "NON EMPTY|"
                                    alternateAxisCommand &= setOnRow & "|"

                                    If (selectOnRow <> "") Then
                                        alternateAxisCommand &= "DIMENSION PROPERTIES|"
                                        alternateAxisCommand &= selectOnRow & "|"
                                    End If
                                End If

                                ' The column axis is rebuilt only when it has a set and there is
                                ' at least one measure to place.
                                If (setOnColumn <> "" AndAlso selectedMeasures <> "") Then

                                    Dim localAxisHeirarchies As CPStrings = New CPStrings()
                                    ' The column hierarchies, in axis order, set where the
                                    ' measures set goes inside the CrossJoin chain.
                                    tableResult.ExtractColumnDimensions(localAxisHeirarchies, True)

                                    areaExtract = ""
                                    If (Not (localAxisHeirarchies Is Nothing)) AndAlso (localAxisHeirarchies.Count > 0) Then
                                        If (tableResult.IsNonEmptyDefinedOnColumn = True) Then areaExtract &= "NON EMPTY|"

                                        ' The hierarchy count picks the shape: one hierarchy means
                                        ' the measures alone, two mean a single CrossJoin, and
                                        ' more mean a longer chain.
                                        Select Case localAxisHeirarchies.Count
                                            Case 1
                                                areaExtract &= "{|"
                                                areaExtract &= selectedMeasures & "|"
                                                areaExtract &= "}|"

                                            Case 2
                                                areaExtract &= "CrossJoin|"
                                                areaExtract &= "(|"

                                                ' The search finds the measure hierarchy's position.
                                                ' If it is not found, dimIndex ends at Count, which
                                                ' is not 0, so the else branch below puts the first
                                                ' hierarchy first and the measures second.
                                                Dim dimIndex As Integer = 0
                                                For dimIndex = 0 To localAxisHeirarchies.Count - 1
                                                    If localAxisHeirarchies(dimIndex).Equals(measureHeirarchy.UniqueName) Then
                                                        Exit For
                                                    End If
                                                Next

                                                ' The measures set replaces the measure hierarchy in
                                                ' its own position, and the other hierarchy is taken
                                                ' with the axis object's GetExtractString.
                                                If (dimIndex = 0) Then
                                                    areaExtract &= "{|"
                                                    areaExtract &= selectedMeasures & "|"
                                                    areaExtract &= "}|"
                                                    areaExtract &= ",|"
                                                    areaExtract &= tableResult.QueryAxisObjects(0).GetExtractString(localAxisHeirarchies(localAxisHeirarchies.Count - 1))
                                                Else
                                                    areaExtract &= tableResult.QueryAxisObjects(0).GetExtractString(localAxisHeirarchies(0))
                                                    areaExtract &= ",|"
                                                    areaExtract &= "{|"
                                                    areaExtract &= selectedMeasures & "|"
                                                    areaExtract &= "}|"
                                                End If
                                                areaExtract &= ")|"

                                            Case Is > 2
                                                ' Same position search as for two hierarchies. Here
                                                ' dimIndex picks among first, last and middle
                                                ' layouts.
                                                Dim dimIndex As Integer = 0
                                                For dimIndex = 0 To localAxisHeirarchies.Count - 1
                                                    If localAxisHeirarchies(dimIndex).Equals(measureHeirarchy.UniqueName) Then
                                                        Exit For
                                                    End If
                                                Next

                                                Dim sDims As String = ""
                                                ' nUseOver is always True, so the Select Case below
                                                ' runs the first Case whose Boolean condition is
                                                ' True, in effect an If/ElseIf on dimIndex.
                                                Dim nUseOver As Boolean = True Or (dimIndex = 0)
                                                Select Case nUseOver

                                                    ' Measures first: one CrossJoin of the measures with
                                                    ' a single extract of all remaining hierarchies,
                                                    ' passed to GetExtractString as one comma-joined
                                                    ' name list.
                                                    Case (dimIndex = 0)

                                                        areaExtract &= "CrossJoin|"
                                                        areaExtract &= "(|"

                                                        areaExtract &= "{|"
                                                        areaExtract &= selectedMeasures & "|"
                                                        areaExtract &= "}|"
                                                        areaExtract &= ",|"

                                                        For ii As Integer = 1 To localAxisHeirarchies.Count - 1
                                                            If (sDims <> "") Then sDims &= ","
                                                            sDims &= localAxisHeirarchies(ii)
                                                        Next

                                                        areaExtract &= tableResult.QueryAxisObjects(0).GetExtractString(sDims)
                                                        areaExtract &= ")|"


                                                    ' Measures last: a single extract of all hierarchies
                                                    ' before the last, crossed with the measures.
                                                    Case (dimIndex = localAxisHeirarchies.Count - 1)

                                                        areaExtract &= "CrossJoin|"
                                                        areaExtract &= "(|"

                                                        For ii As Integer = 0 To localAxisHeirarchies.Count - 2
                                                            If (sDims <> "") Then sDims &= ","
                                                            sDims &= localAxisHeirarchies(ii)
                                                        Next

                                                        areaExtract &= tableResult.QueryAxisObjects(0).GetExtractString(sDims)
                                                        areaExtract &= ",|"

                                                        areaExtract &= "{|"
                                                        areaExtract &= selectedMeasures & "|"
                                                        areaExtract &= "}|"

                                                        areaExtract &= ")|"

                                                    ' Measures in the middle, or not found: nested
                                                    ' CrossJoins built from the inside out. The
                                                    ' innermost pair is hierarchy 0 with either the
                                                    ' measures (when dimIndex is 1) or hierarchy 1.
                                                    Case Else

                                                        Dim secondAreaExtract As String = ""
                                                        secondAreaExtract &= "CrossJoin|"
                                                        secondAreaExtract &= "(|"
                                                        secondAreaExtract &= tableResult.QueryAxisObjects(0).GetExtractString(localAxisHeirarchies(0))
                                                        secondAreaExtract &= ",|"
                                                        If (dimIndex = 1) Then
                                                            secondAreaExtract &= "{|"
                                                            secondAreaExtract &= selectedMeasures & "|"
                                                            secondAreaExtract &= "}|"
                                                        Else
                                                            secondAreaExtract &= tableResult.QueryAxisObjects(0).GetExtractString(localAxisHeirarchies(1))
                                                        End If
                                                        secondAreaExtract &= ")|"

                                                        ' Count-2 outer CrossJoin openers plus the inner one
                                                        ' match the Count-1 closing parentheses. For
                                                        ' example, with 4 hierarchies and measures at index
                                                        ' 2 this gives
                                                        ' CrossJoin(CrossJoin(CrossJoin(E0,E1),{m}),E3).
                                                        Dim remainingCount As Integer = localAxisHeirarchies.Count - 3
                                                        If (remainingCount >= 0) Then
                                                            For ii As Integer = 2 To localAxisHeirarchies.Count - 1
                                                                areaExtract &= "CrossJoin|"
                                                                areaExtract &= "(|"
                                                            Next

                                                            areaExtract &= secondAreaExtract

                                                            ' Each later hierarchy adds one nesting level. The
                                                            ' measures set goes where the measure hierarchy
                                                            ' appears; every other position uses that
                                                            ' hierarchy's extract.
                                                            For ii As Integer = 2 To localAxisHeirarchies.Count - 1
                                                                sDims = localAxisHeirarchies(ii)
                                                                areaExtract &= ",|"
                                                                If sDims.Equals(measureHeirarchy.UniqueName) Then
                                                                    areaExtract &= "{|"
                                                                    areaExtract &= selectedMeasures & "|"
                                                                    areaExtract &= "}|"
                                                                Else
                                                                    areaExtract &= tableResult.QueryAxisObjects(0).GetExtractString(sDims)
                                                                End If
                                                                areaExtract &= ")|"
                                                            Next
                                                        End If

                                                End Select

                                        End Select

                                        ' The column dimension properties are re-attached after
                                        ' the rebuilt set so the grid keeps the same member
                                        ' properties.
                                        If (areaExtract <> "") AndAlso (selectOnColumn <> "") Then
                                            areaExtract &= "DIMENSION PROPERTIES|"
                                            areaExtract &= selectOnColumn & "|"
                                        End If
                                    End If
                                End If

                            ' The measure is on rows: the column axis is copied unchanged into
                            ' areaExtract, and the row axis is rebuilt into alternateAxisCommand.
                            Case TableAxisIndexEnum.TableAxisRow
                                If (setOnColumn <> "") Then
                                    areaExtract = ""
                                    If (tableResult.IsNonEmptyDefinedOnColumn = True) Then areaExtract &= "NON EMPTY|"
                                    areaExtract &= setOnColumn & "|"

                                    If (selectOnColumn <> "") Then
                                        areaExtract &= "DIMENSION PROPERTIES|"
                                        areaExtract &= selectOnColumn & "|"
                                    End If
                                End If

                                ' Requires a row set and at least one measure. Otherwise the query
                                ' has only the column axis.
                                If (setOnRow <> "" AndAlso selectedMeasures <> "") Then

                                    Dim localAxisHeirarchies As CPStrings = New CPStrings()
                                    ' Row hierarchies, in axis order, for placing the measures
                                    ' set. The layouts below mirror the column case but use axis
                                    ' object 1.
                                    tableResult.ExtractRowDimensions(localAxisHeirarchies, True)

                                    alternateAxisCommand = ""
                                    If (Not (localAxisHeirarchies Is Nothing)) AndAlso (localAxisHeirarchies.Count > 0) Then
                                        If (tableResult.IsNonEmptyDefinedOnRow = True) Then alternateAxisCommand &= "NON EMPTY|"


                                        ' One hierarchy gives just the measures set on rows; two
                                        ' give one CrossJoin; more give the chain built below.
                                        Select Case localAxisHeirarchies.Count
                                            Case 1
                                                alternateAxisCommand &= "{|"
                                                alternateAxisCommand &= selectedMeasures & "|"
                                                alternateAxisCommand &= "}|"

                                            ' Two row hierarchies: the measures take the measure
                                            ' hierarchy's place. If that hierarchy is not found,
                                            ' dimIndex ends at 2 and the measures go second.
                                            Case 2
                                                alternateAxisCommand &= "CrossJoin|"
                                                alternateAxisCommand &= "(|"

                                                Dim dimIndex As Integer = 0
                                                For dimIndex = 0 To localAxisHeirarchies.Count - 1
                                                    If localAxisHeirarchies(dimIndex).Equals(measureHeirarchy.UniqueName) Then
                                                        Exit For
                                                    End If
                                                Next

                                                If (dimIndex = 0) Then
                                                    alternateAxisCommand &= "{|"
                                                    alternateAxisCommand &= selectedMeasures & "|"
                                                    alternateAxisCommand &= "}|"
                                                    alternateAxisCommand &= ",|"
                                                    alternateAxisCommand &= tableResult.QueryAxisObjects(1).GetExtractString(localAxisHeirarchies(localAxisHeirarchies.Count - 1))
                                                Else
                                                    alternateAxisCommand &= tableResult.QueryAxisObjects(1).GetExtractString(localAxisHeirarchies(0))
                                                    alternateAxisCommand &= ",|"
                                                    alternateAxisCommand &= "{|"
                                                    alternateAxisCommand &= selectedMeasures & "|"
                                                    alternateAxisCommand &= "}|"
                                                End If
                                                alternateAxisCommand &= ")|"

                                            ' Three or more row hierarchies: the position of the
                                            ' measure hierarchy picks the layout, exactly as on
                                            ' columns.
                                            Case Is > 2
                                                Dim dimIndex As Integer = 0
                                                For dimIndex = 0 To localAxisHeirarchies.Count - 1
                                                    If localAxisHeirarchies(dimIndex).Equals(measureHeirarchy.UniqueName) Then
                                                        Exit For
                                                    End If
                                                Next

                                                Dim sDims As String = ""

                                                ' Always True, so the first Case whose condition is
                                                ' True is taken.
                                                Dim nUseOver As Boolean = True Or (dimIndex = 0)
                                                Select Case nUseOver

                                                    Case (dimIndex = 0)

                                                        alternateAxisCommand &= "CrossJoin|"
                                                        alternateAxisCommand &= "(|"

                                                        alternateAxisCommand &= "{|"
                                                        alternateAxisCommand &= selectedMeasures & "|"
                                                        alternateAxisCommand &= "}|"
                                                        alternateAxisCommand &= ",|"

                                                        For ii As Integer = 1 To localAxisHeirarchies.Count - 1
                                                            If (sDims <> "") Then sDims &= ","
                                                            sDims &= localAxisHeirarchies(ii)
                                                        Next

                                                        alternateAxisCommand &= tableResult.QueryAxisObjects(1).GetExtractString(sDims)
                                                        alternateAxisCommand &= ")|"

                                                    Case (dimIndex = localAxisHeirarchies.Count - 1)

                                                        alternateAxisCommand &= "CrossJoin|"
                                                        alternateAxisCommand &= "(|"

                                                        For ii As Integer = 0 To localAxisHeirarchies.Count - 2
                                                            If (sDims <> "") Then sDims &= ","
                                                            sDims &= localAxisHeirarchies(ii)
                                                        Next

                                                        alternateAxisCommand &= tableResult.QueryAxisObjects(1).GetExtractString(sDims)
                                                        alternateAxisCommand &= ",|"

                                                        alternateAxisCommand &= "{|"
                                                        alternateAxisCommand &= selectedMeasures & "|"
                                                        alternateAxisCommand &= "}|"

                                                        alternateAxisCommand &= ")|"

                                                    ' Middle position on rows: nested CrossJoins opened
                                                    ' Count-2 times around the innermost pair, then
                                                    ' closed once for each hierarchy from index 2 on.
                                                    Case Else

                                                        Dim secondAreaExtract As String = ""
                                                        secondAreaExtract &= "CrossJoin|"
                                                        secondAreaExtract &= "(|"
                                                        secondAreaExtract &= tableResult.QueryAxisObjects(1).GetExtractString(localAxisHeirarchies(0))
                                                        secondAreaExtract &= ",|"
                                                        If (dimIndex = 1) Then
                                                            secondAreaExtract &= "{|"
                                                            secondAreaExtract &= selectedMeasures & "|"
                                                            secondAreaExtract &= "}|"
                                                        Else
                                                            secondAreaExtract &= tableResult.QueryAxisObjects(1).GetExtractString(localAxisHeirarchies(1))
                                                        End If
                                                        secondAreaExtract &= ")|"

                                                        Dim remainingCount As Integer = localAxisHeirarchies.Count - 3
                                                        If (remainingCount >= 0) Then
                                                            For ii As Integer = 2 To localAxisHeirarchies.Count - 1
                                                                alternateAxisCommand &= "CrossJoin|"
                                                                alternateAxisCommand &= "(|"
                                                            Next

                                                            alternateAxisCommand &= secondAreaExtract

                                                            For ii As Integer = 2 To localAxisHeirarchies.Count - 1
                                                                sDims = localAxisHeirarchies(ii)
                                                                alternateAxisCommand &= ",|"
                                                                If sDims.Equals(measureHeirarchy.UniqueName) Then
                                                                    alternateAxisCommand &= "{|"
                                                                    alternateAxisCommand &= selectedMeasures & "|"
                                                                    alternateAxisCommand &= "}|"
                                                                Else
                                                                    alternateAxisCommand &= tableResult.QueryAxisObjects(1).GetExtractString(sDims)
                                                                End If
                                                                alternateAxisCommand &= ")|"
                                                            Next
                                                        End If

                                                End Select
                                        End Select

                                        ' Row dimension properties follow the rebuilt row set.
                                        If (alternateAxisCommand <> "") AndAlso (selectOnRow <> "") Then
                                            alternateAxisCommand &= "DIMENSION PROPERTIES|"
                                            alternateAxisCommand &= selectOnRow & "|"
                                        End If
                                    End If
                                End If
                        End Select

                        ' Without an axis 0 clause no SELECT can be formed, so the handler stops
                        ' here without recording history or running a query.
                        If (areaExtract = "") Then Return

                        Dim fullMdx As String = ""

                        ' The WITH section keeps the order the definitions rely on: the existing
                        ' calculated definitions, then the named set, then the new member that
                        ' refers to that set by name.
                        If (tableResult.WithClause <> "") Then
                            fullMdx = fullMdx & "WITH|" & tableResult.WithClause & "|"
                        End If

                        If (withClause <> "") Then
                            If (fullMdx = "") Then fullMdx &= "WITH|"
                            fullMdx &= withClause & "|"
                        End If

                        If (alternateMdx <> "") Then
                            If (fullMdx = "") Then fullMdx &= "WITH|"
                            fullMdx &= alternateMdx & "|"
                        End If

                        If (setName <> "") Then
                            If (fullMdx = "") Then fullMdx &= "WITH|"
                            fullMdx &= setName & "|"
                        End If

                        ' GetWithMdx is applied only when a WITH section exists; otherwise the
                        ' text starts directly at SELECT.
                        If (fullMdx <> "") Then fullMdx = GetWithMdx(fullMdx)

                        ' The rebuilt or copied column clause always goes on AXIS(0). A second
                        ' axis is added only when its clause is non-empty.
                        fullMdx &= "SELECT|"
                        fullMdx &= areaExtract & "|"
                        fullMdx &= "ON AXIS(0)|"

                        If (alternateAxisCommand <> "") Then
                            fullMdx &= "," + "|"
                            fullMdx &= alternateAxisCommand & "|"
                            fullMdx &= "ON AXIS(1)|"
                        End If

                        fullMdx &= "FROM|"
                        fullMdx &= tableResult.CubeName & "|"
                        ' The original slicer is kept, so the new column or row is computed under
                        ' the same filters.
                        If (tableResult.WhereClause <> "") Then
                            fullMdx &= "WHERE|" & tableResult.WhereClause
                        End If

                        ' CELL PROPERTIES is appended after OptimizeMdxCommand, joined with vbCrLf
                        ' instead of the '|' marker used in the rest of the text.
                        fullMdx = OptimizeMdxCommand(fullMdx)

                        If (tableResult.CellPropertiesClause <> "") Then
                            fullMdx &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & tableResult.CellPropertiesClause
                        End If

                        ' Any previous internal query entry is dropped and replaced by a new one
                        ' with the percentage-difference drill type, under the same parent as the
                        ' query histories.
                        If (Not mvarQueryInternalBase Is Nothing) Then mvarQueryInternalBase = Nothing

                        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.InternalQueryMeasureAddDiffFromSetPerc)
                        ' The short name strips "[Measures]", dots and brackets from the measure's
                        ' unique name. For example, "[Measures].[Sales]" becomes "Sales", and the
                        ' friendly name becomes the localized caption followed by "(Sales)".
                        mvarQueryInternalBase.ShortName = Replace(mdxMeasure, "[Measures]", "")
                        mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
                        mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
                        mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
                        mvarQueryInternalBase.ItemUniqueName = mdxMeasure
                        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS & "(" & mvarQueryInternalBase.ShortName & ")"

                        ' With table operations active, the query before totals is saved both in
                        ' the style and in the field. The check near the top of this handler reads
                        ' that saved base, so a later command rebuilds from the query without
                        ' totals. AdditionalRowsAndColumnsCalculation then returns the text to
                        ' run.
                        If (TestingMod_SumAndAverage = True) Then
                            If (tableResult.TableOperationsList.Count > 0) Then
                                IQueryTableStyle.SetValue("TableOperationsBaseMDX", fullMdx)
                                TableOperationsBaseMDX = fullMdx
                                fullMdx = AdditionalRowsAndColumnsCalculation(sender, e, tableResult, fullMdx)
                            End If
                        End If

                        ' An empty result from the operations step skips execution. Otherwise the
                        ' query runs as an internal query, with False as its second argument.
                        If (fullMdx <> "") Then
                            ExecuteInternalQuery(fullMdx, False)
                        End If

                    Catch ex As Exception
                        ' Any failure while building or running the query is passed to the shared
                        ' error handler, and the table is left as it was before the command.
                        GarroTix.Orion.Utility.E(ex)
                    End Try

                End If
            End If

        End Sub

#End Region


    End Class
End Namespace
