' Handles a menu command that ranks one measure of the cube results table. The clicked item's Tag
' holds either a parsed table member or an ADOMD member, and that member must be on a measures
' level. From it the handler builds and runs an MDX query that adds a calculated Rank member next
' to the measure, ranking each cell across the opposite axis. The query comes from one of two
' results: a fresh one built from the stored table-operations base MDX, with sum and average
' measures left out, or the current result. Its parts are joined as pipe-separated tokens: named
' sets for both axes, the Rank/Order member, the measure's axis rebuilt with CrossJoin, and the
' original slicer and cell properties. In design mode the command is forwarded to the designer
' instead. Otherwise a new internal history entry is recorded before the query runs.
Imports C1.C1FlexGrid
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable
Imports GarroTix.Orion.Core.Collections
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1Chart
Imports System.Math
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Orion
Imports GarroTix.Strings

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

        ''' <summary>
        ''' Runs on a menu click whose Tag carries the measure to rank. Every failed check below
        ''' returns without a message, so a click that does nothing means one of these guards fired.
        ''' </summary>
        Protected NotOverridable Overrides Sub OnMeasureRank(ByVal sender As Object, ByVal e As System.EventArgs)
            If sender Is Nothing Then
                Exit Sub
            End If

            ' The compare is on the exact runtime type, so an object of a class derived from
            ' ToolStripMenuItem is ignored as well.
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then
                Exit Sub
            End If

            Dim SenderMenuItem As System.Windows.Forms.ToolStripMenuItem = sender
            If SenderMenuItem Is Nothing Then
                Exit Sub
            End If

            If SenderMenuItem.Tag Is Nothing Then
                Exit Sub
            End If

            ' An exception anywhere below ends the action and is logged; the designer forward
            ' logs its own.
            Try
                ' These four values are filled by whichever Tag type matches and are checked
                ' together after the result is chosen. A Tag of any other type leaves them at
                ' their defaults, and the action ends at the Heir check.
                Dim TextToSearchFor As String = ""
                Dim Caption As String = ""

                Dim ColTuple As String = ""
                Dim Heir As Heirarchy = Nothing

                ' -1 marks that no axis was found. It is tested before any MDX is built.
                Dim ic As TableAxisIndexEnum = -1

                ' Select Case True runs the first Case whose expression is True. Each Case
                ' compares the Tag's exact type, so only these two Tag types can be ranked.
                Select Case True
                    Case SenderMenuItem.Tag.GetType Is GetType(QueryTableParserMember)
                        Dim parserMember As QueryTableParserMember = SenderMenuItem.Tag
                        If parserMember Is Nothing Then
                            Exit Sub
                        End If
                        If parserMember.Level Is Nothing Then
                            Exit Sub
                        End If
                        ' Only members of a measures level can be ranked. A dimension member
                        ' reaching this handler ends the action.
                        If parserMember.Level.IsMeasureLevel = False Then
                            Exit Sub
                        End If

                        TextToSearchFor = parserMember.UniqueName
                        Caption = parserMember.Caption
                        Heir = parserMember.Level.Heirarchy
                        ic = parserMember.TableAxisIndex
                    Case SenderMenuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        Dim ADMem As Microsoft.AnalysisServices.AdomdClient.Member = SenderMenuItem.Tag
                        If ADMem Is Nothing Then
                            Exit Sub
                        End If
                        Dim Lev As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                        ' For an ADOMD member, the wrapper Level is looked up on the selected cube
                        ' by the member's level name. Its axis comes from GetTableAxisIndex rather
                        ' than from the member.
                        Lev = QueryTableResult.SelectedCube.LevelFromUniqueName(ADMem.LevelName)
                        If Lev Is Nothing Then
                            Exit Sub
                        End If
                        If Lev.IsMeasureLevel = False Then
                            Exit Sub
                        End If

                        TextToSearchFor = ADMem.UniqueName
                        Caption = ADMem.Caption
                        Heir = Lev.Heirarchy
                        ic = GetTableAxisIndex(ADMem)
                End Select

                ' rt is the result the rank query is built from. Every later read of axes,
                ' clauses, measures and cube name uses rt, not QueryTableResult.
                Dim rt As QueryTableResult = Nothing

                ' A separate result is built only when table operations exist and a base MDX is
                ' stored under this key. This method stores that key near its end when
                ' TestingMod_SumAndAverage is set. The new result shares the current cube, axis
                ' hierarchies, display mode and operation list.
                If QueryTableResult.TableOperationsList.Count > 0 AndAlso _
                    String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) = False Then
                    Dim TOBaseMdx As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    rt = New QueryTableResult(QueryTableResult.SelectedCube, TOBaseMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                    rt.DisplayMode = QueryTableResult.DisplayMode
                    rt.TableOperationsList = QueryTableResult.TableOperationsList
                    ' A failure while copying measures is logged and ends the action, so no rank
                    ' query runs with a partial measure list.
                    Try
                        ' The empty Case drops each measure whose caption contains SUMA_STRING or
                        ' AVG_STRING, and every other measure is added. So the rank query built on
                        ' the base MDX never carries those columns.
                        For Each sumavg As QueryMeasure In QueryTableResult.QueryMeasures
                            Select Case True
                                Case sumavg.MeasureCaption.Contains(SUMA_STRING), sumavg.MeasureCaption.Contains(AVG_STRING)
                                Case Else
                                    rt.QueryMeasures.Add(sumavg)
                            End Select
                        Next
                    Catch ex As Exception
                        GarroTix.Orion.Utility.E(ex)
                        Exit Sub
                    End Try
                Else
                    ' Otherwise rt is QueryTableResult itself, with its full measure list,
                    ' including any sum or average measures.
                    rt = QueryTableResult
                End If

                ' These checks come after the result is chosen, so the base-MDX branch runs even
                ' for a Tag that is later rejected. All four values are needed for the Rank
                ' expression, the designer call and the history entry.
                If Heir Is Nothing Then
                    Exit Sub
                End If
                If TextToSearchFor = "" Then
                    Exit Sub
                End If
                If Caption = "" Then
                    Exit Sub
                End If
                If ic = -1 Then
                    Exit Sub
                End If

                Dim RowDims As String = ""
                Dim ColDims As String = ""

                Dim RowDimsProperties As String = ""
                Dim ColDimsProperties As String = ""

                ' Axis 0 feeds the column strings and axis 1 the row strings. Each axis keeps its
                ' set text apart from its DIMENSION PROPERTIES text, so the properties can be
                ' reattached after the axis is rebuilt.
                If rt.QueryAxisObjects.Count > 0 Then
                    ColDims = rt.QueryAxisObjects(0).NoDimensionPropertiesString
                    ColDimsProperties += rt.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If
                If rt.QueryAxisObjects.Count > 1 Then
                    RowDims = rt.QueryAxisObjects(1).NoDimensionPropertiesString
                    RowDimsProperties += rt.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If
                ' A query without a column axis ends here. An empty row axis is still allowed at
                ' this point, but it leaves PartialTupleRow or PartialTupleCol empty, which stops
                ' the non-designer path further down.
                If ColDims = "" Then
                    Exit Sub
                End If

                Dim BeforeWithClause As String = ""

                Dim sIc As New CPStrings
                Dim PartialTupleCol As String = ""
                Dim PartialTupleRow As String = ""

                ' TotalSet always names the row set and ColTotalSet the column set. Wth holds the
                ' WITH definition of TotalSet and RowSet holds the WITH definition of ColTotalSet.
                Dim TotalSet As String = ""
                Dim Wth As String = ""
                Dim RowSet As String = ""
                Dim ColTotalSet As String = ""

                ' With the measure on columns, the row set is defined as AXIS(1) of the final
                ' query and the column set copies the original column text. With the measure on
                ' rows this is reversed: the row set copies RowDims and the column set is AXIS(0).
                ' Either way, the set the rank orders over is the final opposite axis.
                Select Case ic
                    Case TableAxisIndexEnum.ColumnAxis
                        If RowDims <> "" Then
                            TotalSet += "CubePlayerRowSet"
                            ' GetSetUniqueName takes the base name and rt and returns the name to
                            ' define, or empty, which ends the action.
                            TotalSet = GetSetUniqueName(TotalSet, rt)
                            If TotalSet = "" Then
                                Exit Sub
                            End If
                            ' Each token is followed by a | marker. The assembled text passes
                            ' through GetWithMdx and OptimizeMdxCommand before it runs.
                            Wth += "SET|"
                            Wth += TotalSet + "|"
                            Wth += "AS|"
                            Wth += "'|"
                            Wth += "AXIS(1)|"
                            Wth += "'|"
                        End If
                        ColTotalSet += "CubePlayerColumnSet"
                        ColTotalSet = GetSetUniqueName(ColTotalSet, rt)
                        If ColTotalSet = "" Then
                            Exit Sub
                        End If
                        RowSet += "SET|"
                        RowSet += ColTotalSet + "|"
                        RowSet += "AS|"
                        RowSet += "'|"
                        RowSet += ColDims + "|"
                        RowSet += "'|"
                    Case TableAxisIndexEnum.RowAxis
                        If RowDims <> "" Then
                            TotalSet += "CubePlayerRowSet"
                            TotalSet = GetSetUniqueName(TotalSet, rt)
                            If TotalSet = "" Then
                                Exit Sub
                            End If
                            Wth += "SET|"
                            Wth += TotalSet + "|"
                            Wth += "AS|"
                            Wth += "'|"
                            Wth += RowDims + "|"
                            Wth += "'|"
                        End If
                        ColTotalSet += "CubePlayerColumnSet"
                        ColTotalSet = GetSetUniqueName(ColTotalSet, rt)
                        If ColTotalSet = "" Then
                            Exit Sub
                        End If
                        RowSet += "SET|"
                        RowSet += ColTotalSet + "|"
                        RowSet += "AS|"
                        RowSet += "'|"
                        RowSet += "AXIS(0)|"
                        RowSet += "'|"
                End Select

                ' PartialTupleCol comes from the measure's own axis. Each hierarchy there becomes
                ' its CurrentMember, except the measure's hierarchy, which is replaced by the
                ' measure itself. PartialTupleRow comes from the other axis, with the measure's
                ' hierarchy left out. Example: column hierarchies H and D, with H the measure's
                ' hierarchy, measure M and row hierarchy P give (M,D.CurrentMember) and
                ' (P.CurrentMember).
                Select Case ic
                    Case TableAxisIndexEnum.ColumnAxis
                        If ColDims <> "" Then
                            Dim sIrow As New CPStrings
                            ' Each entry filled in here is compared with Heir.UniqueName, so
                            ' entries are matched as hierarchy unique names.
                            rt.ExtractColumnDimensions(sIrow, True)
                            If Not sIrow Is Nothing AndAlso sIrow.Count > 0 Then
                                Dim sI As New CPStrings
                                For iA As Integer = 0 To sIrow.Count - 1
                                    ' The comma goes in before every entry after the first,
                                    ' including the measure, so the tuple keeps one slot per
                                    ' hierarchy in axis order.
                                    If PartialTupleCol <> "" Then
                                        PartialTupleCol += ","
                                    End If
                                    If Heir.UniqueName.Equals(sIrow(iA)) = False Then
                                        PartialTupleCol += sIrow(iA) + ".CurrentMember"
                                        sI.Add(sIrow(iA))
                                    Else
                                        PartialTupleCol += TextToSearchFor
                                    End If
                                Next
                                If PartialTupleCol <> "" Then
                                    PartialTupleCol = "(" + PartialTupleCol + ")"
                                End If
                            End If
                        End If

                        If RowDims <> "" Then
                            Dim sIrow As New CPStrings
                            rt.ExtractRowDimensions(sIrow, True)
                            If Not sIrow Is Nothing AndAlso sIrow.Count > 0 Then
                                Dim sI As New CPStrings
                                For iA As Integer = 0 To sIrow.Count - 1
                                    ' Here a comma is added only before kept entries, because the
                                    ' measure's hierarchy is dropped rather than replaced on this
                                    ' axis.
                                    If Heir.UniqueName.Equals(sIrow(iA)) = False Then
                                        If PartialTupleRow <> "" Then
                                            PartialTupleRow += ","
                                        End If
                                        PartialTupleRow += sIrow(iA) + ".CurrentMember"
                                        sI.Add(sIrow(iA))
                                    End If
                                Next
                                If PartialTupleRow <> "" Then
                                    PartialTupleRow = "(" + PartialTupleRow + ")"
                                End If
                            End If
                        End If

                    ' The same two tuples with the axes swapped: the measure's tuple comes from
                    ' the row hierarchies and the context tuple from the column hierarchies.
                    Case TableAxisIndexEnum.RowAxis
                        If RowDims <> "" Then
                            Dim sIrow As New CPStrings
                            rt.ExtractRowDimensions(sIrow, True)
                            If Not sIrow Is Nothing AndAlso sIrow.Count > 0 Then
                                Dim sI As New CPStrings
                                For iA As Integer = 0 To sIrow.Count - 1
                                    If PartialTupleCol <> "" Then
                                        PartialTupleCol += ","
                                    End If
                                    If Heir.UniqueName.Equals(sIrow(iA)) = False Then
                                        PartialTupleCol += sIrow(iA) + ".CurrentMember"
                                        sI.Add(sIrow(iA))
                                    Else
                                        PartialTupleCol += TextToSearchFor
                                    End If
                                Next
                                If PartialTupleCol <> "" Then
                                    PartialTupleCol = "(" + PartialTupleCol + ")"
                                End If
                            End If
                        End If

                        If ColDims <> "" Then
                            Dim sIrow As New CPStrings
                            rt.ExtractColumnDimensions(sIrow, True)
                            If Not sIrow Is Nothing AndAlso sIrow.Count > 0 Then
                                Dim sI As New CPStrings
                                For iA As Integer = 0 To sIrow.Count - 1
                                    If Heir.UniqueName.Equals(sIrow(iA)) = False Then
                                        If PartialTupleRow <> "" Then
                                            PartialTupleRow += ","
                                        End If
                                        PartialTupleRow += sIrow(iA) + ".CurrentMember"
                                        sI.Add(sIrow(iA))
                                    End If
                                Next
                                If PartialTupleRow <> "" Then
                                    PartialTupleRow = "(" + PartialTupleRow + ")"
                                End If
                            End If
                        End If
                End Select

                ' The designer check comes after the tuples are built but before they are tested.
                ' The designer call uses only the measure name and caption, so it runs even when a
                ' tuple is empty.
                CheckForDesigner()
                If IsItDesigner Then
                    Try
                        ' The flag is cleared before forwarding, so it does not stay set for the
                        ' next call unless CheckForDesigner sets it again. The caption passed on
                        ' has no Rank suffix yet.
                        IsItDesigner = False
                        DesignerCommandClick(sender, Nothing, "Rank", False, TextToSearchFor, Nothing, "", Caption, Nothing, Nothing)
                    Catch ex As Exception
                        GarroTix.Orion.Utility.E(ex)
                    End Try
                    Exit Sub
                End If

                ' The Rank expression needs both tuples, so outside design mode ranking needs
                ' hierarchies on both axes.
                If PartialTupleCol = "" Then
                    Exit Sub
                End If
                If PartialTupleRow = "" Then
                    Exit Sub
                End If
                ' The expression orders the ranked set by the measure tuple, descending and
                ' breaking hierarchies. It then returns the position of the current context tuple
                ' in that order, using the same measure tuple as the value for ties.
                ColTuple += "'|"
                ColTuple += "Rank (TUPLE_|,Order(TOTAL_SET_|,MEASURE_|_TUPLE,BDESC), MEASURE_|_TUPLE)"
                ColTuple += "'|"

                Select Case ic
                    Case TableAxisIndexEnum.ColumnAxis
                        ' MEASURE_|_TUPLE must be replaced before MEASURE_|, because the shorter
                        ' marker is its prefix. Otherwise each long marker would turn into the
                        ' measure name followed by _TUPLE. With the example tuples, the result is
                        ' Rank ((P.CurrentMember),Order(RowSetName,(M,D.CurrentMember),BDESC),
                        ' (M,D.CurrentMember)), which ranks the current row among all rows for
                        ' that column.
                        ColTuple = Replace(ColTuple, "TOTAL_SET_|", TotalSet)
                        ColTuple = Replace(ColTuple, "MEASURE_|_TUPLE", PartialTupleCol)
                        ColTuple = Replace(ColTuple, "MEASURE_|", TextToSearchFor)
                        ColTuple = Replace(ColTuple, "TUPLE_|", PartialTupleRow)
                    Case TableAxisIndexEnum.RowAxis
                        ' On rows, the order runs over the column set, so each column is ranked
                        ' among all columns of its row.
                        ColTuple = Replace(ColTuple, "TOTAL_SET_|", ColTotalSet)
                        ColTuple = Replace(ColTuple, "MEASURE_|_TUPLE", PartialTupleCol)
                        ColTuple = Replace(ColTuple, "MEASURE_|", TextToSearchFor)
                        ColTuple = Replace(ColTuple, "TUPLE_|", PartialTupleRow)
                End Select
                ' The suffixed caption names the calculated member. GetMemberUniqueName returns
                ' its name under [Measures] for rt, or empty, which ends the action.
                Caption += " Rank"
                Caption = GetMemberUniqueName("[Measures]", Caption, rt)
                If Caption = "" Then
                    Exit Sub
                End If
                ColTuple = "MEMBER|" + Caption + "|AS|" + ColTuple
                Dim CpComplexColumn As String = ""
                ' The measure list is rebuilt in rt's order, with the rank member placed right
                ' after the ranked measure. Measures A, B and C with B ranked give A,|B,|R,|C,
                ' where R is the name from GetMemberUniqueName. If no measure name equals the
                ' ranked one, the rank member is left off the axis.
                For Each ms As QueryMeasure In rt.QueryMeasures

                    If CpComplexColumn <> "" Then
                        CpComplexColumn += ",|"
                    End If
                    CpComplexColumn += ms.MeasureName

                    If ms.MeasureName.Equals(TextToSearchFor) Then
                        CpComplexColumn += ",|"
                        CpComplexColumn += Caption
                    End If
                Next

                Dim CpColumn As String = ""
                Dim CpRows As String = ""
                ' The axis that holds the measure is rebuilt around CpComplexColumn. The other
                ' axis is copied from its original text, keeping its NON EMPTY flag and dimension
                ' properties.
                Select Case ic
                    Case TableAxisIndexEnum.ColumnAxis
                        If RowDims <> "" Then
                            CpRows = ""
                            If rt.IsNonEmptyDefinedOnRow Then
                                CpRows += "NON EMPTY|"
                            End If
                            CpRows += RowDims + "|"
                            If RowDimsProperties <> "" Then
                                CpRows += "DIMENSION PROPERTIES|"
                                CpRows += RowDimsProperties + "|"
                            End If
                        End If
                        If ColDims <> "" AndAlso CpComplexColumn <> "" Then
                            Dim sIcols As New CPStrings
                            rt.ExtractColumnDimensions(sIcols, True)
                            CpColumn = ""
                            If Not sIcols Is Nothing AndAlso sIcols.Count > 0 Then
                                If rt.IsNonEmptyDefinedOnColumn Then
                                    CpColumn += "NON EMPTY|"
                                End If
                                ' The measure set takes the position of the measure's hierarchy in
                                ' the CrossJoin, so the axis keeps its original nesting order.
                                ' With one hierarchy it is just the set; with two it goes first or
                                ' second.
                                Select Case sIcols.Count
                                    Case 1
                                        CpColumn += "{|"
                                        CpColumn += CpComplexColumn + "|"
                                        CpColumn += "}|"
                                    Case 2
                                        CpColumn += "CrossJoin|"
                                        CpColumn += "(|"
                                        Dim Xi As Integer = 0
                                        ' Xi stops at the index of the entry equal to the
                                        ' measure's hierarchy.
                                        For Xi = 0 To sIcols.Count - 1
                                            If sIcols(Xi).Equals(Heir.UniqueName) Then
                                                Exit For
                                            End If
                                        Next
                                        If Xi = 0 Then
                                            CpColumn += "{|"
                                            CpColumn += CpComplexColumn + "|"
                                            CpColumn += "}|"
                                            CpColumn += ",|"
                                            ' The other hierarchy's part is the column axis
                                            ' object's GetExtractString text for that hierarchy
                                            ' name.
                                            CpColumn += rt.QueryAxisObjects(0).GetExtractString(sIcols(sIcols.Count - 1))
                                        Else
                                            CpColumn += rt.QueryAxisObjects(0).GetExtractString(sIcols(0))
                                            CpColumn += ",|"
                                            CpColumn += "{|"
                                            CpColumn += CpComplexColumn + "|"
                                            CpColumn += "}|"
                                        End If
                                        CpColumn += ")|"
                                    ' With three or more hierarchies, a measure at the front or
                                    ' back needs one CrossJoin, with the rest passed to
                                    ' GetExtractString as one comma-joined name list. A measure in
                                    ' the middle needs nested CrossJoins.
                                    Case Is > 2
                                        Dim Xi As Integer = 0
                                        For Xi = 0 To sIcols.Count - 1
                                            If sIcols(Xi).Equals(Heir.UniqueName) Then
                                                Exit For
                                            End If
                                        Next
                                        Dim ColTupleStr As String = ""
                                        Dim set_flag_eaverage As Boolean = True
                                        Select Case True
                                            ' set_flag_eaverage is always True, so each Case
                                            ' compares True with the bracketed condition and
                                            ' matches only when it holds. The cases are tried in
                                            ' order: first position, then last position, then
                                            ' middle.
                                            Case set_flag_eaverage = (Xi = 0)
                                                CpColumn += "CrossJoin|"
                                                CpColumn += "(|"
                                                CpColumn += "{|"
                                                CpColumn += CpComplexColumn + "|"
                                                CpColumn += "}|"
                                                CpColumn += ",|"
                                                ' For hierarchies H, D and G with H the measure's
                                                ' hierarchy, this gives CrossJoin({measures},text
                                                ' for D,G).
                                                For i As Integer = 1 To sIcols.Count - 1
                                                    If ColTupleStr <> "" Then
                                                        ColTupleStr += ","
                                                    End If
                                                    ColTupleStr += sIcols(i)
                                                Next
                                                CpColumn += rt.QueryAxisObjects(0).GetExtractString(ColTupleStr)
                                                CpColumn += ")|"
                                            Case set_flag_eaverage = (Xi = sIcols.Count - 1)
                                                CpColumn += "CrossJoin|"
                                                CpColumn += "(|"
                                                For i As Integer = 0 To sIcols.Count - 2
                                                    If ColTupleStr <> "" Then
                                                        ColTupleStr += ","
                                                    End If
                                                    ColTupleStr += sIcols(i)
                                                Next
                                                CpColumn += rt.QueryAxisObjects(0).GetExtractString(ColTupleStr)
                                                CpColumn += ",|"
                                                CpColumn += "{|"
                                                CpColumn += CpComplexColumn + "|"
                                                CpColumn += "}|"
                                                CpColumn += ")|"
                                            ' In the middle case, the innermost CrossJoin pairs
                                            ' the first hierarchy with either the measure set,
                                            ' when that is second, or the second hierarchy. Each
                                            ' later hierarchy then wraps it in another CrossJoin.
                                            ' Four hierarchies with the measure third give
                                            ' CrossJoin(CrossJoin(CrossJoin(E0,E1),{measures}),E3),
                                            ' where each E is a GetExtractString text.
                                            Case Else
                                                Dim ColTupleStr1 As String = ""
                                                ColTupleStr1 += "CrossJoin|"
                                                ColTupleStr1 += "(|"
                                                ColTupleStr1 += rt.QueryAxisObjects(0).GetExtractString(sIcols(0))
                                                ColTupleStr1 += ",|"
                                                If Xi = 1 Then
                                                    ColTupleStr1 += "{|"
                                                    ColTupleStr1 += CpComplexColumn + "|"
                                                    ColTupleStr1 += "}|"
                                                Else
                                                    ColTupleStr1 += rt.QueryAxisObjects(0).GetExtractString(sIcols(1))
                                                End If
                                                ColTupleStr1 += ")|"
                                                Xi = sIcols.Count - 3
                                                If Xi >= 0 Then
                                                    ' One opening CrossJoin is written per hierarchy
                                                    ' from index 2 on, matching the one closing bracket
                                                    ' each gets in the next loop.
                                                    For i As Integer = 2 To sIcols.Count - 1
                                                        CpColumn += "CrossJoin|"
                                                        CpColumn += "(|"
                                                    Next
                                                    CpColumn += ColTupleStr1
                                                    For i As Integer = 2 To sIcols.Count - 1
                                                        ColTupleStr = sIcols(i)
                                                        CpColumn += ",|"
                                                        If ColTupleStr.Equals(Heir.UniqueName) Then
                                                            CpColumn += "{|"
                                                            CpColumn += CpComplexColumn + "|"
                                                            CpColumn += "}|"
                                                        Else
                                                            CpColumn += rt.QueryAxisObjects(0).GetExtractString(ColTupleStr)
                                                        End If
                                                        CpColumn += ")|"

                                                    Next

                                                End If
                                        End Select

                                End Select
                            End If
                            ' Dimension properties follow the rebuilt set, as they followed the
                            ' original column axis.
                            If CpColumn <> "" AndAlso ColDimsProperties <> "" Then
                                CpColumn += "DIMENSION PROPERTIES|"
                                CpColumn += ColDimsProperties + "|"
                            End If
                        End If
                    ' Mirror of the column case with the axes swapped: the columns are copied and
                    ' the rows are rebuilt from axis 1.
                    Case TableAxisIndexEnum.RowAxis
                        If ColDims <> "" Then
                            CpColumn = ""
                            If (rt.IsNonEmptyDefinedOnColumn) Then
                                CpColumn += "NON EMPTY|"
                            End If
                            CpColumn += ColDims + "|"
                            If ColDimsProperties <> "" Then
                                CpColumn += "DIMENSION PROPERTIES|"
                                CpColumn += ColDimsProperties + "|"
                            End If
                        End If
                        If RowDims <> "" AndAlso CpComplexColumn <> "" Then
                            Dim sIrows As New CPStrings
                            rt.ExtractRowDimensions(sIrows, True)
                            CpRows = ""
                            If Not sIrows Is Nothing AndAlso sIrows.Count > 0 Then
                                If rt.IsNonEmptyDefinedOnRow Then
                                    CpRows += "NON EMPTY|"
                                End If
                                Select Case sIrows.Count
                                    Case 1
                                        CpRows += "{|"
                                        CpRows += CpComplexColumn + "|"
                                        CpRows += "}|"
                                    Case 2
                                        CpRows += "CrossJoin|"
                                        CpRows += "(|"
                                        Dim Xi As Integer = 0
                                        For Xi = 0 To sIrows.Count - 1
                                            If sIrows(Xi).Equals(Heir.UniqueName) Then
                                                Exit For
                                            End If
                                        Next
                                        If Xi = 0 Then
                                            CpRows += "{|"
                                            CpRows += CpComplexColumn + "|"
                                            CpRows += "}|"
                                            CpRows += ",|"
                                            CpRows += rt.QueryAxisObjects(1).GetExtractString(sIrows(sIrows.Count - 1))
                                        Else
                                            CpRows += rt.QueryAxisObjects(1).GetExtractString(sIrows(0))
                                            CpRows += ",|"
                                            CpRows += "{|"
                                            CpRows += CpComplexColumn + "|"
                                            CpRows += "}|"
                                        End If
                                        CpRows += ")|"
                                    Case Is > 2
                                        Dim Xi As Integer = 0
                                        For Xi = 0 To sIrows.Count - 1
                                            If sIrows(Xi).Equals(Heir.UniqueName) Then
                                                Exit For
                                            End If
                                        Next
                                        Dim RowTupleStr As String = ""
                                        Dim set_flag_eaverage As Boolean = True
                                        Select Case True
                                            Case set_flag_eaverage = (Xi = 0)
                                                CpRows += "CrossJoin|"
                                                CpRows += "(|"
                                                CpRows += "{|"
                                                CpRows += CpComplexColumn + "|"
                                                CpRows += "}|"
                                                CpRows += ",|"
                                                For i As Integer = 1 To sIrows.Count - 1
                                                    If RowTupleStr <> "" Then
                                                        RowTupleStr += ","
                                                    End If
                                                    RowTupleStr += sIrows(i)
                                                Next
                                                CpRows += rt.QueryAxisObjects(1).GetExtractString(RowTupleStr)
                                                CpRows += ")|"
                                            Case set_flag_eaverage = (Xi = sIrows.Count - 1)
                                                CpRows += "CrossJoin|"
                                                CpRows += "(|"
                                                For i As Integer = 0 To sIrows.Count - 2
                                                    If RowTupleStr <> "" Then
                                                        RowTupleStr += ","
                                                    End If
                                                    RowTupleStr += sIrows(i)
                                                Next
                                                CpRows += rt.QueryAxisObjects(1).GetExtractString(RowTupleStr)
                                                CpRows += ",|"
                                                CpRows += "{|"
                                                CpRows += CpComplexColumn + "|"
                                                CpRows += "}|"
                                                CpRows += ")|"
                                            Case Else
                                                Dim RowTupleStr1 As String = ""
                                                RowTupleStr1 += "CrossJoin|"
                                                RowTupleStr1 += "(|"
                                                RowTupleStr1 += rt.QueryAxisObjects(1).GetExtractString(sIrows(0))
                                                RowTupleStr1 += ",|"
                                                If Xi = 1 Then
                                                    RowTupleStr1 += "{|"
                                                    RowTupleStr1 += CpComplexColumn + "|"
                                                    RowTupleStr1 += "}|"
                                                Else
                                                    RowTupleStr1 += rt.QueryAxisObjects(1).GetExtractString(sIrows(1))
                                                End If
                                                RowTupleStr1 += ")|"
                                                Xi = sIrows.Count - 3
                                                If Xi >= 0 Then
                                                    For i As Integer = 2 To sIrows.Count - 1
                                                        CpRows += "CrossJoin|"
                                                        CpRows += "(|"
                                                    Next
                                                    CpRows += RowTupleStr1
                                                    For i As Integer = 2 To sIrows.Count - 1
                                                        RowTupleStr = sIrows(i)
                                                        CpRows += ",|"
                                                        If RowTupleStr.Equals(Heir.UniqueName) Then
                                                            CpRows += "{|"
                                                            CpRows += CpComplexColumn + "|"
                                                            CpRows += "}|"
                                                        Else
                                                            CpRows += rt.QueryAxisObjects(1).GetExtractString(RowTupleStr)
                                                        End If
                                                        CpRows += ")|"

                                                    Next

                                                End If
                                        End Select

                                End Select
                            End If
                            If CpRows <> "" AndAlso RowDimsProperties <> "" Then
                                CpRows += "DIMENSION PROPERTIES|"
                                CpRows += RowDimsProperties + "|"
                            End If
                        End If
                End Select
                ' Only an empty column axis stops the action here. An empty row string just leaves
                ' out AXIS(1).
                If CpColumn = "" Then
                    Exit Sub
                End If
                ' WITH is written once, before the first non-empty part. The existing WITH clause
                ' comes first, then the two set definitions, and the rank member last, so the sets
                ' it names are defined before it.
                Dim cpl As String = ""
                If rt.WithClause <> "" Then
                    cpl += "WITH|"
                    cpl += rt.WithClause + "|"
                End If
                If Wth <> "" Then
                    If cpl = "" Then
                        cpl += "WITH|"
                    End If
                    cpl += Wth + "|"
                End If
                If RowSet <> "" Then
                    If cpl = "" Then
                        cpl += "WITH|"
                    End If
                    cpl += RowSet + "|"
                End If
                If BeforeWithClause <> "" Then
                    If cpl = "" Then
                        cpl += "WITH|"
                    End If
                    cpl += BeforeWithClause + "|"
                End If
                If ColTuple <> "" Then
                    If cpl = "" Then
                        cpl += "WITH|"
                    End If
                    cpl += ColTuple + "|"
                End If
                If cpl <> "" Then
                    ' GetWithMdx is applied only to the WITH part, before SELECT is appended.
                    cpl = GetWithMdx(cpl)
                End If
                cpl += "SELECT|"
                cpl += CpColumn + "|"
                cpl += "ON AXIS(0)|"
                If CpRows <> "" Then
                    cpl += ",|"
                    cpl += CpRows + "|"
                    cpl += "ON AXIS(1)|"
                End If
                cpl += "FROM|"
                cpl += rt.CubeName + "|"
                If rt.WhereClause <> "" Then
                    cpl += "WHERE|" + rt.WhereClause
                End If

                ' Cell properties are added after OptimizeMdxCommand, on their own lines, so that
                ' call never sees them.
                cpl = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(cpl)
                If rt.CellPropertiesClause <> "" Then
                    cpl += vbCrLf + vbCrLf + "CELL PROPERTIES" + vbCrLf + rt.CellPropertiesClause
                End If

                ' Any previous internal history entry is replaced by a new one, typed for measure
                ' rank calculations, under the same parent.
                If Not mvarQueryInternalBase Is Nothing Then
                    mvarQueryInternalBase = Nothing
                End If
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.MeasureRankCalculations)
                ' The short name strips [Measures], dots and brackets from the unique name.
                ' [Measures].[Unit Sales] becomes Unit Sales, and the friendly name becomes the
                ' localized label followed by (Unit Sales).
                mvarQueryInternalBase.ShortName = Replace(TextToSearchFor, "[Measures]", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
                mvarQueryInternalBase.ItemUniqueName = TextToSearchFor
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_RANK_CALCULATIONS + "(" + mvarQueryInternalBase.ShortName + ")"

                ' The rank MDX is saved as the new base before AdditionalRowsAndColumnsCalculation
                ' extends it. The start of this method rebuilds its result from that base, with
                ' sum and average measures removed. cpl is then replaced by the extended text.
                If TestingMod_SumAndAverage = True AndAlso rt.TableOperationsList.Count > 0 Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", cpl)
                    TableOperationsBaseMDX = cpl
                    cpl = AdditionalRowsAndColumnsCalculation(sender, e, rt, cpl)
                End If
                ' cpl always holds a SELECT before the extension step, so only that step can leave
                ' it empty and skip execution.
                If cpl <> "" Then
                    ExecuteInternalQuery(cpl, False)
                End If
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try
        End Sub
    End Class
End Namespace
