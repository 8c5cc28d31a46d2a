' Rewrites an MDX query so the grid shows averaged tuples next to the cells it already has.
' OnAverageAll_Only reads one recorded table operation from the QueryTableResult and resolves
' which hierarchy and axis it targets. It then wraps each axis set in a named SET and appends,
' through Union, a tuple of calculated average members. The SET and MEMBER definitions are
' gathered as "|"-separated tokens and placed after any existing WITH clause. The result is run
' through GetWithMdx, joined with SELECT, FROM and WHERE, and passed through
' CommonRoutines.OptimizeMdxCommand. As a side effect, the class field mvarQueryInternalBase is
' replaced by a history entry describing the average.
Imports GarroTix.Strings
Imports GarroTix.Bounds


Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Utility.CPDefinitionHelper
Imports GarroTix.Utility.PMFHelper
Imports System.io
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


    ''' <summary>
    ''' Implements IQueryGridSyle.OnAverageAll_Only. qtr supplies the axes, measures, the WITH,
    ''' WHERE and CELL PROPERTIES clauses and the recorded operations. The incoming mdx comes back
    ''' unchanged when nothing can be averaged or an exception is thrown. Other early exits return
    ''' Nothing, and only a full build returns the new query text.
    ''' </summary>
    Function OnAverageAll_Only(ByVal qtr As QueryTableResult, ByVal mdx As String, _
                                    Optional ByVal neesRowMdx As Boolean = False, _
                                    Optional ByVal needRowsMdx As Boolean = True, _
                                    Optional ByVal needRowSet As Boolean = True, _
                                    Optional ByVal needColumnSet As Boolean = True, _
                                    Optional ByVal rowSetName As String = "_ColSet0", _
                                    Optional ByVal columnSetName As String = "_ColSet1") As String _
                                                        Implements IQueryGridSyle.OnAverageAll_Only

        ' Every exception raised inside this block ends in the Catch at the bottom and returns mdx
        ' unchanged. That includes an index past the end of the split operation text and a Nothing
        ' reached through qtr.
        Try

            ' A Nothing argument falls back to this source's own QueryTableResult.
            If qtr Is Nothing Then qtr = QueryTableResult
            ' With no recorded table operation there is nothing to average, so the incoming query
            ' is returned as is.
            If qtr.TableOperationsList Is Nothing Then Return mdx
            ' The Count check guards the Item(IndexKK) lookup below. Only the single entry at
            ' IndexKK is used, even when more operations are recorded.
            If qtr.TableOperationsList.Count < 1 Then Return mdx


            Dim dimName As String = ""
            Dim membName As String = ""
            Dim strCalc As String = ""
            ' -1 means "not set". It is replaced by 0 as soon as the split yields fields, so the
            ' -1 checks further down only fire when no fields were parsed.
            Dim axisIndex As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum = -1
            ' This hierarchy is compared by UniqueName against each extracted axis dimension to
            ' decide which coordinate gets per-measure members. A Nothing value ends the method
            ' before any MDX is built.
            Dim sourceDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing


            ' The operation text is split on "||||". Field 1 is the dimension or measure name,
            ' field 2 the member name, field 3 the hierarchy string and field 4 the axis name;
            ' field 0 is not read. With fewer than five fields the indexing throws, and the Catch
            ' returns mdx unchanged.
            Dim sOperations() As String = Split(qtr.TableOperationsList.Item(IndexKK), "||||")

            ' Field 4 is read without a length check, so operation text with fewer than five
            ' fields throws here and returns mdx through the Catch.
            If sOperations.Length > 0 Then
                dimName = sOperations(1)
                membName = sOperations(2)
                ' The hierarchy is resolved through the class field mvarCurrentCube, not through
                ' qtr.SelectedCube.
                sourceDimension = mvarCurrentCube.GetHeirarchyFromString _
                                                    (sOperations(3))
                ' axisIndex becomes 0 as soon as fields exist. Only "AxisIndexColumn" and
                ' "AxisIndexRow" have a Case in the Select below.
                axisIndex = 0
                ' Any text other than the three names leaves axisIndex at 0. A value of 0 matches
                ' neither Case in the Select below, so the method then ends at the empty
                ' columnsMdx check.
                If sOperations(4) = "AxisIndexColumn" Then
                    axisIndex = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisIndexColumn

                ElseIf sOperations(4) = "AxisIndexRow" Then
                    axisIndex = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisIndexRow
                ElseIf sOperations(4) = "AxisIndexFilter" Then
                    axisIndex = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisIndexFilter
                End If
            End If

            ' A hierarchy that cannot be resolved, or an empty name, member or axis, leaves the
            ' query unchanged.
            If sourceDimension Is Nothing Then
                Return mdx
            Else
                If dimName = "" Then Return mdx
                If membName = "" Then Return mdx
                If axisIndex = -1 Then Return mdx
            End If

            If sourceDimension Is Nothing Then
                Exit Function
            Else
                If dimName = "" Then Exit Function
                If membName = "" Then Exit Function
                If axisIndex = -1 Then Exit Function
            End If


            ' The set strings hold the axis sets without their DIMENSION PROPERTIES. The "From"
            ' strings hold only those properties, which are re-attached after each rebuilt axis.
            Dim rowsSet As String = ""
            Dim columnsSet As String = ""
            Dim rowsFromString As String = ""
            Dim colFromstring As String = ""
            ' Axis 0 holds the columns and axis 1 the rows. The set is taken without DIMENSION
            ' PROPERTIES because those must follow the whole Union, so they are appended after it.
            If qtr.QueryAxisObjects.Count > 0 Then
                ' Only the first two axis objects are read. Any further axis in
                ' qtr.QueryAxisObjects is not carried into the rewritten query.
                columnsSet = qtr.QueryAxisObjects(0).NoDimensionPropertiesString

                colFromstring &= qtr.QueryAxisObjects(0).DimensionPropertiesString(True)

            End If
            ' With a single axis object, rowsSet stays empty, so no row part is built and the
            ' final SELECT has only AXIS(0).
            If qtr.QueryAxisObjects.Count > 1 Then
                rowsSet = qtr.QueryAxisObjects(1).NoDimensionPropertiesString

                rowsFromString &= qtr.QueryAxisObjects(1).DimensionPropertiesString(True)

            End If
            ' columnsMdx and rowsMdx receive the rebuilt axis specifications. Named SET
            ' definitions go into withMDX and MEMBER definitions into MemberWith, so at assembly
            ' every SET precedes the members whose expressions name it.
            Dim columnsMdx As String = ""
            Dim rowsMdx As String = ""
            Dim MemberWith As String = ""
            Dim withMDX As String = ""
            ' On a column average, the per-measure members go on the axis holding the picked
            ' hierarchy, and plain Avg members go on the rows. On a row average, rows get
            ' per-measure and "Total" members, and columns get one average member for dimName.
            Select Case axisIndex
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisIndexColumn
                    ' In this branch the row axis is rebuilt first, so the row set's definition
                    ' lands in withMDX before the column set's.
                    If rowsSet <> "" Then
                        Dim strSet As New GarroTix.Strings.CPStrings
                        Dim retMember As String = ""
                        Dim setName As String = ""
                        Dim setColl As New GarroTix.Strings.CPStrings
                        Dim strMemberPart As String = ""
                        ' strSet receives the unique names of the row axis dimensions, in axis
                        ' order. This call passes False, while the other three extraction calls
                        ' pass True.
                        qtr.ExtractRowDimensions(strSet, False)
                        ' When no dimensions are extracted, setColl stays empty and rowsMdx stays
                        ' empty. The original rows are then absent from the rebuilt query, because
                        ' AXIS(1) is written only for a non-empty rowsMdx.
                        If strSet IsNot Nothing AndAlso strSet.Count > 0 Then
                            ' This base name is passed through GetSetUniqueName, and an empty
                            ' result jumps to Err_Heandle.
                            setName = "CubePlayerΣRowSet"
                            setName = GetSetUniqueName(setName, qtr)
                            If setName = "" Then GoTo Err_Heandle
                            ' WITH text is built as tokens separated by "|" and handed to
                            ' GetWithMdx and OptimizeMdxCommand later. Example:
                            ' SET|CubePlayerΣRowSet|AS|'|<rows set>|'|. The named set wraps the
                            ' current axis set so the average members can refer to it by name.
                            strMemberPart = "SET|"
                            strMemberPart &= setName & "|"
                            strMemberPart &= "AS|"
                            strMemberPart &= "'|"
                            strMemberPart &= rowsSet & "|"
                            strMemberPart &= "'|"
                            ' Each pass resets retMember. An empty name from GetMemberUniqueName
                            ' jumps to Err_Heandle, which discards everything built so far.
                            For iTR As Integer = 0 To strSet.Count - 1
                                retMember = ""
                                ' Each dimension on the axis gets its own average member, so the
                                ' appended tuple has one coordinate per dimension.
                                retMember = GetMemberUniqueName(strSet.Item(iTR), AVG_STRING, qtr)

                                If retMember = "" Then
                                    GoTo Err_Heandle
                                End If


                                ' setColl follows strSet order. That order fixes the coordinate
                                ' order of the appended tuple, which has to match the dimension
                                ' order of the named set for Union to accept it.
                                setColl.Add(retMember)
                                Dim MemberMdx As String = ""

                                MemberMdx &= "'|"
                                MemberMdx &= "Avg( SET_|)"
                                MemberMdx &= "'|"
                                ' Avg over the named set with no value expression averages
                                ' whatever measure the cell is evaluated for.
                                MemberMdx = Replace(MemberMdx, "SET_|", setName)

                                ' If GetMemberUniqueName returned M and the set name is S, this
                                ' appends MEMBER|M|AS|'|Avg( S)'|. Entries are concatenated with
                                ' no separator of their own, because each one already ends in
                                ' "'|".
                                MemberWith &= "MEMBER|" & retMember & "|AS|" & MemberMdx
                            Next
                        End If

                        If strMemberPart <> "" Then
                            withMDX &= strMemberPart
                        End If

                        If setColl.Count > 0 Then
                            rowsMdx = ""

                            ' NON EMPTY is kept only when the original row axis had it.
                            If qtr.IsNonEmptyDefinedOnRow Then
                                rowsMdx &= "NON EMPTY|"
                            End If

                            ' Union needs both sets to have the same dimensionality. So the cross
                            ' join of one-member sets builds a single tuple with one average
                            ' member per dimension on the axis, and that tuple is appended after
                            ' the original set.
                            rowsMdx &= "Union(" & setName & ","
                            Select Case setColl.Count
                                Case 1
                                    ' With one dimension on the axis, the appended set is just {M}
                                    ' and no CrossJoin is needed.
                                    rowsMdx &= "{" & setColl.Item(0) & "}"
                                ' With two dimensions, CrossJoin({a},{b}) yields the single tuple
                                ' (a,b).
                                Case 2
                                    rowsMdx &= "CrossJoin"
                                    rowsMdx &= "("
                                    rowsMdx &= "{" & setColl.Item(0) & "}"
                                    rowsMdx &= ","
                                    rowsMdx &= "{" & setColl.Item(1) & "}"
                                    rowsMdx &= ")"
                                ' Nesting example for four members a, b, c and d: the loop writes
                                ' "CrossJoin(" twice, then the inner pair, then ",{c})" and
                                ' ",{d})", giving
                                ' CrossJoin(CrossJoin(CrossJoin({a},{b}),{c}),{d}). Each opening
                                ' written in the first loop is closed by exactly one ")" in the
                                ' second loop.
                                Case Is > 2
                                    Dim OutTotalMember As String = ""
                                    OutTotalMember &= "CrossJoin"
                                    OutTotalMember &= "("
                                    OutTotalMember &= "{" & setColl.Item(0) & "}"
                                    OutTotalMember &= ","
                                    OutTotalMember &= "{" & setColl.Item(1) & "}"
                                    OutTotalMember &= ")"
                                    Dim cnt As Integer = setColl.Count - 3
                                    If cnt >= 0 Then
                                        ' With three entries this loop runs once, giving
                                        ' CrossJoin(CrossJoin({a},{b}),{c}). The nesting depth
                                        ' grows by one for each entry past the second.
                                        For i As Integer = 2 To setColl.Count - 1
                                            rowsMdx &= "CrossJoin"
                                            rowsMdx &= "("
                                        Next
                                        rowsMdx &= OutTotalMember
                                        For i As Integer = 2 To setColl.Count - 1
                                            rowsMdx &= ","
                                            rowsMdx &= "{" & setColl.Item(i) & "}"
                                            rowsMdx &= ")"
                                        Next
                                    End If

                            End Select

                            ' This ")" closes the Union opened above.
                            rowsMdx &= ")|"

                            ' DIMENSION PROPERTIES has to come after the closing ")" of the Union,
                            ' not inside it.
                            If rowsFromString <> "" Then
                                rowsMdx &= "DIMENSION PROPERTIES|"
                                rowsMdx &= rowsFromString & "|"
                            End If


                        End If
                    End If
                    ' This block runs whether or not a row part was built above. The column axis
                    ' is rebuilt from columnsSet on its own.
                    If columnsSet <> "" Then
                        Dim strSet As New GarroTix.Strings.CPStrings
                        Dim retMember As String = ""
                        Dim setName As String = ""
                        Dim setColl As New GarroTix.Strings.CPStrings
                        Dim strMemberPart As String = ""
                        ' In the column-average branch, only the column dimensions are matched
                        ' against the picked hierarchy. On the row axis above, every dimension got
                        ' a plain Avg member.
                        qtr.ExtractColumnDimensions(strSet, True)
                        If strSet IsNot Nothing AndAlso strSet.Count > 0 Then
                            ' This base name is passed through GetSetUniqueName, and an empty
                            ' result jumps to Err_Heandle.
                            setName = "CubePlayerΣColumnSet"
                            setName = GetSetUniqueName(setName, qtr)
                            If setName = "" Then GoTo Err_Heandle
                            strMemberPart = "SET|"
                            strMemberPart &= setName & "|"
                            strMemberPart &= "AS|"
                            strMemberPart &= "'|"
                            strMemberPart &= columnsSet & "|"
                            strMemberPart &= "'|"
                            For iTR As Integer = 0 To strSet.Count - 1

                                retMember = ""
                                ' membName is reused as scratch here, so the member name parsed
                                ' from the operation no longer holds after this point. Nothing
                                ' below reads it in its original sense.
                                membName = ""

                                ' For the picked hierarchy, one averaged member is built per query
                                ' measure. Their names are joined with commas into one setColl
                                ' entry, so that coordinate becomes a set of several members and
                                ' yields one average per measure.
                                If sourceDimension.UniqueName.Equals(strSet.Item(iTR)) Then
                                    ' One calculated member is produced for every entry in
                                    ' qtr.QueryMeasures. If the query has no measures, retMember
                                    ' stays empty and an empty entry is still added to setColl.
                                    For Each strMeasure As QueryMeasure In qtr.QueryMeasures
                                        membName = ""
                                        ' This call passes the literal " Average" as the suffix.
                                        ' The other calls pass AVG_STRING or "Total".
                                        membName = GetSumMemberUniqueName(strSet.Item(iTR), strMeasure.MeasureCaption, " Average", qtr)

                                        If membName = "" Then
                                            GoTo Err_Heandle
                                        End If

                                        Dim MemberMdx As String = ""

                                        MemberMdx &= "'|"
                                        ' Placeholders are filled by Replace. With measure name
                                        ' [Measures].[Sales] and set name S, the text becomes
                                        ' '|Avg(Generate(S,{[Measures].[Sales]}))'|.
                                        MemberMdx &= "Avg(Generate(SET_|,{MEASURE_|}))"
                                        MemberMdx &= "'|"
                                        MemberMdx = Replace(MemberMdx, "MEASURE_|", strMeasure.MeasureName)
                                        MemberMdx = Replace(MemberMdx, "SET_|", setName)
                                        MemberWith &= "MEMBER|" & membName & "|AS|" & MemberMdx
                                        ' FORMAT_STRING is appended only for the Msolap server
                                        ' type and only when the measure has a format string. This
                                        ' keeps the averaged member in the measure's own format.
                                        If qtr.SelectedCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Msolap Then
                                            If strMeasure.FormatString <> "" Then
                                                ' The clause follows the member's closing "'|" token
                                                ' directly, and the format string is quoted with
                                                ' single quotes inside it.
                                                MemberWith &= ",FORMAT_STRING= '" & strMeasure.FormatString & "'"
                                            End If
                                        End If
                                        If retMember <> "" Then
                                            ' Names are comma-joined. With two measures the entry
                                            ' becomes "m1,m2", later wrapped as {m1,m2}.
                                            retMember &= ","
                                        End If
                                        retMember &= membName
                                    Next
                                    ' The whole list is one setColl entry. In a CrossJoin, {m1,m2}
                                    ' therefore multiplies the appended tuples by the number of
                                    ' measures, giving one average tuple per measure.
                                    setColl.Add(retMember)
                                Else
                                    ' Column dimensions other than the picked one get an
                                    ' AVG_STRING member that averages over the named column set.
                                    retMember = GetMemberUniqueName(strSet.Item(iTR), AVG_STRING, qtr)

                                    If retMember = "" Then
                                        GoTo Err_Heandle
                                    End If
                                    ' The name is added to setColl before its definition is built.
                                    ' Both happen only after the empty-name check has passed.
                                    setColl.Add(retMember)
                                    Dim MemberMdx As String = ""

                                    MemberMdx &= "'|"
                                    MemberMdx &= "Avg( SET_|)"
                                    MemberMdx &= "'|"
                                    MemberMdx = Replace(MemberMdx, "SET_|", setName)

                                    MemberWith &= "MEMBER|" & retMember & "|AS|" & MemberMdx

                                End If

                            Next
                        End If
                        If strMemberPart <> "" Then
                            withMDX &= strMemberPart
                        End If
                        If setColl.Count > 0 Then
                            columnsMdx = ""
                            ' NON EMPTY is kept only when the original column axis had it.
                            If qtr.IsNonEmptyDefinedOnColumn Then columnsMdx &= "NON EMPTY|"
                            ' As on rows, the named set comes first in the Union, so the original
                            ' columns keep their order and the average tuples follow them.
                            columnsMdx &= "Union(" & setName & ","

                            Select Case setColl.Count
                                Case 1
                                    columnsMdx &= "{" & setColl.Item(0) & "}"
                                Case 2
                                    columnsMdx &= "CrossJoin"
                                    columnsMdx &= "("
                                    columnsMdx &= "{" & setColl.Item(0) & "}"
                                    columnsMdx &= ","
                                    columnsMdx &= "{" & setColl.Item(1) & "}"
                                    columnsMdx &= ")"
                                Case Is > 2
                                    Dim OutTotalMember As String = ""
                                    OutTotalMember &= "CrossJoin"
                                    OutTotalMember &= "("
                                    OutTotalMember &= "{" & setColl.Item(0) & "}"
                                    OutTotalMember &= ","
                                    OutTotalMember &= "{" & setColl.Item(1) & "}"
                                    OutTotalMember &= ")"
                                    Dim cnt As Integer = setColl.Count - 3
                                    If cnt >= 0 Then
                                        For i As Integer = 2 To setColl.Count - 1
                                            columnsMdx &= "CrossJoin"
                                            columnsMdx &= "("
                                        Next
                                        columnsMdx &= OutTotalMember
                                        For i As Integer = 2 To setColl.Count - 1
                                            columnsMdx &= ","
                                            columnsMdx &= "{" & setColl.Item(i) & "}"
                                            columnsMdx &= ")"
                                        Next
                                    End If

                            End Select

                            ' This ")" closes the Union opened above.
                            columnsMdx &= ")|"

                            If colFromstring <> "" Then
                                columnsMdx &= "DIMENSION PROPERTIES|"
                                columnsMdx &= colFromstring & "|"
                            End If


                        End If
                    End If

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisIndexRow
                    If rowsSet <> "" Then
                        Dim strSet As New GarroTix.Strings.CPStrings
                        Dim retMember As String = ""

                        Dim setName As String = ""
                        Dim setColl As New GarroTix.Strings.CPStrings
                        Dim strMemberPart As String = ""
                        ' Unlike the column-average branch, rows are extracted here with True.
                        qtr.ExtractRowDimensions(strSet, True)
                        If strSet IsNot Nothing AndAlso strSet.Count > 0 Then
                            setName = "CubePlayerΣRowSet"
                            setName = GetSetUniqueName(setName, qtr)
                            If setName = "" Then GoTo Err_Heandle
                            strMemberPart = "SET|"
                            strMemberPart &= setName & "|"
                            strMemberPart &= "AS|"
                            strMemberPart &= "'|"
                            strMemberPart &= rowsSet & "|"
                            strMemberPart &= "'|"
                            For iTR As Integer = 0 To strSet.Count - 1

                                retMember = ""
                                membName = ""

                                If sourceDimension.UniqueName.Equals(strSet.Item(iTR)) Then
                                    ' Each query measure gets its own averaged member on the
                                    ' picked row hierarchy, named with AVG_STRING rather than the
                                    ' literal " Average".
                                    For Each strMeasure As QueryMeasure In qtr.QueryMeasures
                                        membName = ""
                                        membName = GetSumMemberUniqueName(strSet.Item(iTR), strMeasure.MeasureCaption, AVG_STRING, qtr)

                                        If membName = "" Then
                                            GoTo Err_Heandle
                                        End If

                                        Dim MemberMdx As String = ""

                                        MemberMdx &= "'|"
                                        MemberMdx &= "Avg(Generate(SET_|,{MEASURE_|}))"
                                        MemberMdx &= "'|"
                                        MemberMdx = Replace(MemberMdx, "MEASURE_|", strMeasure.MeasureName)
                                        MemberMdx = Replace(MemberMdx, "SET_|", setName)
                                        MemberWith &= "MEMBER|" & membName & "|AS|" & MemberMdx
                                        If qtr.SelectedCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Msolap Then
                                            If strMeasure.FormatString <> "" Then
                                                MemberWith &= ",FORMAT_STRING= '" & strMeasure.FormatString & "'"
                                            End If
                                        End If
                                        If retMember <> "" Then
                                            retMember &= ","
                                        End If
                                        retMember &= membName
                                    Next
                                    ' As in the column branch, the picked hierarchy contributes a
                                    ' single setColl entry listing every per-measure member.
                                    setColl.Add(retMember)
                                Else
                                    ' Row dimensions other than the picked one get a member named
                                    ' with "Total". It averages that dimension's current member
                                    ' over the rows set.
                                    retMember = GetMemberUniqueName(strSet.Item(iTR), "Total", qtr)

                                    If retMember = "" Then
                                        GoTo Err_Heandle
                                    End If


                                    ' Each unpicked row dimension adds one more coordinate, so the
                                    ' appended tuple has as many coordinates as the row set has
                                    ' dimensions.
                                    setColl.Add(retMember)

                                    Dim MemberMdx As String = ""

                                    MemberMdx &= "'|"
                                    ' With dimension unique name D and set S, the expression
                                    ' becomes '|Avg(Generate(S,{D.CurrentMember}))'|. D is
                                    ' inserted exactly as the extraction returned it.
                                    MemberMdx &= "Avg(Generate(SET_|,{DIMENSION_|.CurrentMember}))"
                                    MemberMdx &= "'|"
                                    MemberMdx = Replace(MemberMdx, "DIMENSION_|", strSet.Item(iTR))
                                    MemberMdx = Replace(MemberMdx, "SET_|", setName)
                                    MemberWith &= "MEMBER|" & retMember & "|AS|" & MemberMdx

                                End If
                            Next
                        End If
                        If strMemberPart <> "" Then
                            withMDX &= strMemberPart
                        End If
                        If setColl.Count > 0 Then
                            rowsMdx = ""

                            If qtr.IsNonEmptyDefinedOnRow Then
                                rowsMdx &= "NON EMPTY|"
                            End If

                            ' The rebuilt row axis keeps every original row tuple and appends the
                            ' Total and average tuple after them.
                            rowsMdx &= "Union(" & setName & ","
                            Select Case setColl.Count
                                Case 1
                                    rowsMdx &= "{" & setColl.Item(0) & "}"
                                Case 2
                                    rowsMdx &= "CrossJoin"
                                    rowsMdx &= "("
                                    rowsMdx &= "{" & setColl.Item(0) & "}"
                                    rowsMdx &= ","
                                    rowsMdx &= "{" & setColl.Item(1) & "}"
                                    rowsMdx &= ")"
                                Case Is > 2
                                    Dim OutTotalMember As String = ""
                                    OutTotalMember &= "CrossJoin"
                                    OutTotalMember &= "("
                                    OutTotalMember &= "{" & setColl.Item(0) & "}"
                                    OutTotalMember &= ","
                                    OutTotalMember &= "{" & setColl.Item(1) & "}"
                                    OutTotalMember &= ")"
                                    Dim cnt As Integer = setColl.Count - 3
                                    If cnt >= 0 Then
                                        For i As Integer = 2 To setColl.Count - 1
                                            rowsMdx &= "CrossJoin"
                                            rowsMdx &= "("
                                        Next
                                        rowsMdx &= OutTotalMember
                                        For i As Integer = 2 To setColl.Count - 1
                                            rowsMdx &= ","
                                            rowsMdx &= "{" & setColl.Item(i) & "}"
                                            rowsMdx &= ")"
                                        Next
                                    End If

                            End Select

                            rowsMdx &= ")|"

                            If rowsFromString <> "" Then
                                rowsMdx &= "DIMENSION PROPERTIES|"
                                rowsMdx &= rowsFromString & "|"
                            End If


                        End If
                    End If


                    If columnsSet <> "" Then
                        Dim strSet As New GarroTix.Strings.CPStrings
                        Dim retMember As String = ""
                        Dim setName As String = ""
                        Dim setColl As New GarroTix.Strings.CPStrings
                        Dim strMemberPart As String = ""
                        qtr.ExtractColumnDimensions(strSet, True)
                        If strSet IsNot Nothing AndAlso strSet.Count > 0 Then
                            setName = "CubePlayerΣColumnSet"
                            setName = GetSetUniqueName(setName, qtr)
                            If setName = "" Then GoTo Err_Heandle
                            strMemberPart = "SET|"
                            strMemberPart &= setName & "|"
                            strMemberPart &= "AS|"
                            strMemberPart &= "'|"
                            strMemberPart &= columnsSet & "|"
                            strMemberPart &= "'|"
                            For iTR As Integer = 0 To strSet.Count - 1

                                retMember = ""


                                ' In the row-average branch, the picked hierarchy's column
                                ' coordinate gets one member, not one per measure.
                                If sourceDimension.UniqueName.Equals(strSet.Item(iTR)) Then
                                    ' On the column side of a row average, dimName is used as the
                                    ' measure inside Generate. Its format string is looked up in
                                    ' QueryMeasures by that same dimName.
                                    retMember = GetSumMemberUniqueName(strSet.Item(iTR), sOperations(2), AVG_STRING, qtr)

                                    If retMember = "" Then
                                        GoTo Err_Heandle
                                    End If
                                    ' retMember holds a single name here, so this coordinate
                                    ' contributes exactly one member to the appended tuple.
                                    setColl.Add(retMember)
                                    Dim MemberMdx As String = ""

                                    MemberMdx &= "'|"
                                    MemberMdx &= "Avg(Generate(SET_|,{MEASURE_|}))"
                                    MemberMdx &= "'|"
                                    ' dimName is inserted verbatim as the measure. With dimName
                                    ' [Measures].[Sales] and set S, the text is
                                    ' '|Avg(Generate(S,{[Measures].[Sales]}))'|.
                                    MemberMdx = Replace(MemberMdx, "MEASURE_|", dimName)
                                    MemberMdx = Replace(MemberMdx, "SET_|", setName)
                                    MemberWith &= "MEMBER|" & retMember & "|AS|" & MemberMdx
                                    If qtr.SelectedCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Msolap Then
                                        Dim oMeasure As QueryMeasure = Nothing
                                        ' When the lookup gives Nothing or a measure without a
                                        ' format string, the member gets no FORMAT_STRING. A
                                        ' lookup that throws instead ends in the Catch and returns
                                        ' mdx.
                                        oMeasure = qtr.QueryMeasures(dimName)
                                        If oMeasure IsNot Nothing AndAlso oMeasure.FormatString <> "" Then
                                            MemberWith &= ",FORMAT_STRING= '" & oMeasure.FormatString & "'"
                                        End If
                                    End If

                                Else
                                    ' Other column dimensions get the plain Avg over the named
                                    ' column set, as in the column-average branch.
                                    retMember = GetMemberUniqueName(strSet.Item(iTR), AVG_STRING, qtr)

                                    If retMember = "" Then
                                        GoTo Err_Heandle
                                    End If
                                    setColl.Add(retMember)
                                    Dim MemberMdx As String = ""

                                    MemberMdx &= "'|"
                                    MemberMdx &= "Avg( SET_|)"
                                    MemberMdx &= "'|"
                                    MemberMdx = Replace(MemberMdx, "SET_|", setName)

                                    MemberWith &= "MEMBER|" & retMember & "|AS|" & MemberMdx

                                End If

                            Next
                        End If
                        If strMemberPart <> "" Then
                            withMDX &= strMemberPart
                        End If
                        If setColl.Count > 0 Then
                            columnsMdx = ""
                            If qtr.IsNonEmptyDefinedOnColumn Then columnsMdx &= "NON EMPTY|"
                            ' Columns are rebuilt the same way as rows: the named set first, then
                            ' the average tuple, then DIMENSION PROPERTIES after the Union.
                            columnsMdx &= "Union(" & setName & ","

                            Select Case setColl.Count
                                Case 1
                                    columnsMdx &= "{" & setColl.Item(0) & "}"
                                Case 2
                                    columnsMdx &= "CrossJoin"
                                    columnsMdx &= "("
                                    columnsMdx &= "{" & setColl.Item(0) & "}"
                                    columnsMdx &= ","
                                    columnsMdx &= "{" & setColl.Item(1) & "}"
                                    columnsMdx &= ")"
                                Case Is > 2
                                    Dim OutTotalMember As String = ""
                                    OutTotalMember &= "CrossJoin"
                                    OutTotalMember &= "("
                                    OutTotalMember &= "{" & setColl.Item(0) & "}"
                                    OutTotalMember &= ","
                                    OutTotalMember &= "{" & setColl.Item(1) & "}"
                                    OutTotalMember &= ")"
                                    Dim cnt As Integer = setColl.Count - 3
                                    If cnt >= 0 Then
                                        For i As Integer = 2 To setColl.Count - 1
                                            columnsMdx &= "CrossJoin"
                                            columnsMdx &= "("
                                        Next
                                        columnsMdx &= OutTotalMember
                                        For i As Integer = 2 To setColl.Count - 1
                                            columnsMdx &= ","
                                            columnsMdx &= "{" & setColl.Item(i) & "}"
                                            columnsMdx &= ")"
                                        Next
                                    End If

                            End Select

                            columnsMdx &= ")|"

                            If colFromstring <> "" Then
                                columnsMdx &= "DIMENSION PROPERTIES|"
                                columnsMdx &= colFromstring & "|"
                            End If


                        End If
                    End If
            End Select

            ' No column part means no query can be built. This covers a missing column set, an
            ' axis value with no Case, or no extracted column dimensions. Exit Function then
            ' returns the String default, Nothing, rather than mdx.
            If columnsMdx = "" Then
                Exit Function
            End If
            Dim strQuery As String = ""

            ' The existing WITH clause goes first so the new sets and members come after its
            ' definitions. "WITH|" is written only once, by whichever part comes first.
            If qtr.WithClause <> "" Then
                strQuery &= "WITH|" & qtr.WithClause & "|"
            End If
            If withMDX <> "" Then
                ' strQuery being empty is the test for "no WITH written yet". That test holds
                ' because nothing else is appended before these WITH blocks.
                If strQuery = "" Then strQuery &= "WITH|"
                strQuery &= withMDX & "|"
            End If
            If MemberWith <> "" Then
                ' MEMBER definitions come after every SET, since their Avg expressions refer to
                ' the named sets by name.
                If strQuery = "" Then strQuery &= "WITH|"
                strQuery &= MemberWith & "|"
            End If


            If strCalc <> "" Then
                If strQuery = "" Then strQuery &= "WITH|"
                strQuery &= strCalc & "|"
            End If

            ' GetWithMdx is applied to the WITH part alone, before SELECT is appended.
            If strQuery <> "" Then strQuery = GetWithMdx(strQuery)



            ' Columns are always on AXIS(0). The rows axis is added only when rowsMdx was built.
            strQuery &= "SELECT|" & columnsMdx & "|"
            strQuery &= "ON AXIS(0)|"

            If rowsMdx <> "" Then
                ' The ",|" token separates the two axis specifications inside the SELECT.
                strQuery &= ",|" & rowsMdx & "|"
                strQuery &= "ON AXIS(1)|"
            End If

            ' qtr.CubeName is inserted as is, with no quoting added here.
            strQuery &= "FROM|" & qtr.CubeName & "|"
            ' WHERE is the last "|"-separated token before OptimizeMdxCommand, and no trailing
            ' separator follows it.
            If qtr.WhereClause <> "" Then strQuery &= "WHERE|" & qtr.WhereClause

            ' CELL PROPERTIES is appended after OptimizeMdxCommand with line breaks, so that text
            ' is never passed through the optimizer.
            strQuery = CommonRoutines.OptimizeMdxCommand(strQuery)
            If qtr.CellPropertiesClause <> "" Then
                strQuery &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & qtr.CellPropertiesClause
            End If

            ' Any previous history entry is dropped. A new ChartMdxOnAverage entry is created only
            ' when mvarQueryHistories exists.
            If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing
            If mvarQueryHistories IsNot Nothing Then
                Dim insideDrill As InternalDrillTypeEnum = _
                                        InternalDrillTypeEnum.ChartMdxOnAverage

                ' The new entry is built from mvarQueryHistories.Parent, tagged ChartMdxOnAverage,
                ' and kept in the field mvarQueryInternalBase.
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, _
                                                         insideDrill)
                ' "[Measures]" is removed before the brackets and dots, otherwise the word
                ' "Measures" would survive. Example: "[Measures].[Sales]" becomes "Sales".
                mvarQueryInternalBase.ShortName = Replace(dimName, "[Measures]", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")

                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")


                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")


                ' ItemUniqueName keeps the raw dimName with its brackets, while ShortName holds
                ' the stripped form.
                mvarQueryInternalBase.ItemUniqueName = dimName

                ' Example FriendlyName: the localized average text followed by "(Sales)".
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_AVERAGE_CALCULATIONS & _
                        "(" & mvarQueryInternalBase.ShortName & ")"
            End If
            ' This is the only path that returns the rewritten query, and it is reached only after
            ' every step above has succeeded.
            Return strQuery
' Err_Heandle is reached only by GoTo, when GetSetUniqueName, GetMemberUniqueName or
' GetSumMemberUniqueName returns an empty name.
Err_Heandle:
            ' Exit Function returns the function's default String value, Nothing, not mdx. Callers
            ' therefore see Nothing when name generation fails.
            Exit Function

        Catch exp As Exception
            ' Any exception raised inside the Try leaves the caller with the mdx it passed in, and
            ' the history field is left as it was before the throw.
            Return mdx
        End Try

    End Function


End Class
End Namespace
