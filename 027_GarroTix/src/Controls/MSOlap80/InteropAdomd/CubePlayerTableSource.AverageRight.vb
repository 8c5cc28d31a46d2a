' Builds an MDX query that adds average calculated members to the column axis of the current table
' query, driven by one recorded table operation. OnAverageRight_Only reads one operation record
' from the QueryTableResult and resolves its hierarchy and axis. It then defines a named set over
' the column dimensions and adds Avg calculated members for each extracted column hierarchy,
' placing them in a Union with the column set on axis 0. The row axis, WITH, WHERE and cell
' properties are copied from the existing query. Across calls it shares CPcolumnSetCreated and
' CPcolumnSetCreatedName, so the set is defined once and later calls refer to it by name; each
' successful call also replaces mvarQueryInternalBase with a history entry for the average. When
' input is missing or any step fails, it returns the mdx it was given.
Option Strict On
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Average Operation"

    ''' <summary>
    ''' Turns one recorded average operation into a new query string; every path that cannot
    ''' complete, including any exception inside the Try, yields the incoming mdx unchanged. Only
    ''' the row and column axis cases build anything, so a record naming the filter axis also ends
    ''' by returning mdx.
    ''' </summary>
    Public Function OnAverageRight_Only(ByVal sender As Object, ByVal e As System.EventArgs, ByVal qtr As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult, ByVal mdx As String) As String
        ' myIndex and myHistory are filled from fields 1 and 2 of the operation record; myIndex
        ' later supplies the item name and short name of the history entry.
        Dim myIndex As String = ""
        Dim myHistory As String = ""
        Dim myTab As String = ""

        ' Starts as an out-of-range value and is overwritten once the operation record has been
        ' split.
        Dim myAxisIndex As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum = CType(-1, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum)
        ' These guards sit outside the Try, so if both qtr and Me.QueryTableResult are Nothing,
        ' the property access on the next line throws to the caller instead of returning mdx.
        If qtr Is Nothing Then qtr = Me.QueryTableResult
        ' With no measures there is nothing to average, so the query is returned untouched; an
        ' empty collection is handled the same way just below.
        If qtr.QueryMeasures Is Nothing Then Return mdx
        ' Check if there any measure exists
        If qtr.QueryMeasures.Count <= 0 Then Return mdx

        ' Resolved from the record's hierarchy unique name; it is compared with each column
        ' hierarchy to choose which one gets a separate average member per measure.
        Dim myHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing

        Try

            If qtr Is Nothing Then qtr = Me.QueryTableResult

            ' An absent or empty operations list means there is no recorded operation to apply.
            If qtr.TableOperationsList Is Nothing Then
                Return mdx
            ElseIf qtr.TableOperationsList.Count < 1 Then
                Return mdx
            Else
                ' Detect index of average inside the qtr.TableOperationsList
                ' qtr.TableOperationsList string foramt. TableOperation & "||||" & myIndex & "||||" & myHistory & "||||" & myHeirarchyUniqueName & "||||" & myAxisIndexString
                Dim operations As String
                ' IndexKK picks which recorded operation is applied; its fields are read by
                ' position after the split.
                operations = qtr.TableOperationsList.Item(IndexKK)
                Dim sp() As String = Split(operations, "||||")
                ' A record with fewer than five fields throws on the index reads below, and the
                ' Catch then returns mdx unchanged.
                If sp.Length > 0 Then
                    myIndex = sp(1)
                    myHistory = sp(2)
                    myHeirarchy = mvarCurrentCube.GetHeirarchyFromString(sp(3))
                    ' Column is the default, so an axis name matching none of the three strings is
                    ' treated as the column axis.
                    myAxisIndex = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisIndexColumn
                    If sp(4) = "AxisIndexColumn" Then
                        myAxisIndex = CType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisIndexColumn, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum)
                    ElseIf sp(4) = "AxisIndexRow" Then
                        myAxisIndex = CType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisIndexRow, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum)
                    ElseIf sp(4) = "AxisIndexFilter" Then
                        ' No Select Case branch below handles the filter axis, so this value
                        ' leaves onColumn empty and the method returns mdx.
                        myAxisIndex = CType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisIndexFilter, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum)
                    End If
                End If

                ' Axis 0 of the existing query supplies the column strings and axis 1 the row
                ' strings; a missing axis leaves its strings empty, which later skips that axis.
                Dim rowDimensionsString As String = ""
                Dim colDimensionsString As String = ""
                Dim rowDimPropertiesString As String = ""
                Dim colDimPropertiesString As String = ""
                If qtr.QueryAxisObjects.Count > 0 Then
                    ' The dimension list and its DIMENSION PROPERTIES are kept apart so the
                    ' properties can be emitted again after the rewritten column expression.
                    colDimensionsString = qtr.QueryAxisObjects(0).NoDimensionPropertiesString
                    colDimPropertiesString &= qtr.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If
                If qtr.QueryAxisObjects.Count > 1 Then
                    rowDimensionsString = qtr.QueryAxisObjects(1).NoDimensionPropertiesString
                    rowDimPropertiesString &= qtr.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If

                ' onRow and onColumn hold the axis expressions as pipe-separated tokens, the same
                ' delimiter used for every fragment assembled in this method.
                Dim onRow As String = ""
                Dim onColumn As String = ""
                Dim withColumn As String = "" ' In this string any definition of the average member will be set
                Dim totalColTitles As String = "" ' In this string a column set titles will be stored
                ' colSetCreated marks that this call reuses a set defined by an earlier call;
                ' newColumnSetName holds a freshly made name until the query is finished.
                Dim colSetCreated As Boolean = False
                Dim newColumnSetName As String = ""

                ' The row and column cases run the same steps; in both, the averages are added on
                ' the column axis and the row axis is copied as it was.
                Select Case myAxisIndex
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisIndexRow
                        ' The row axis is rebuilt from the original query as optional NON EMPTY,
                        ' the dimension list, then optional DIMENSION PROPERTIES with its list,
                        ' each followed by a pipe.
                        If rowDimensionsString <> "" Then
                            onRow = ""
                            If qtr.IsNonEmptyDefinedOnRow Then
                                onRow &= "NON EMPTY|"
                            End If
                            onRow &= rowDimensionsString & "|"
                            If rowDimPropertiesString <> "" Then
                                onRow &= "DIMENSION PROPERTIES|"
                                onRow &= rowDimPropertiesString & "|"
                            End If
                        End If

                        ' Add Column Calculated Measure memebrs on columns.
                        If colDimensionsString <> "" Then
                            ' strCols receives the column hierarchy unique names; colMdxSet
                            ' collects, for each of them, the calculated member names that become
                            ' one cross join operand.
                            Dim strCols As New GarroTix.Strings.CPStrings
                            Dim withColString As String = ""
                            Dim dimNameMdx As String = ""
                            Dim NewDimLine As String = ""
                            Dim colMdxSet As New GarroTix.Strings.CPStrings
                            Dim ColumnSet As String = ""

                            qtr.ExtractColumnDimensions(strCols, True)


                                ' Create a Set of column Dimensions and add measures to each member and create a column list that is not a measure for each and set
                            If Not strCols Is Nothing AndAlso strCols.Count > 0 Then


                                ' When an earlier call already defined the column set, its stored
                                ' name is reused and no SET definition is emitted again.
                                If CPcolumnSetCreated Then
                                    dimNameMdx = CPcolumnSetCreatedName
                                    NewDimLine = ""
                                    colSetCreated = True
                                Else
                                    ' Create a Set of column Dimensions if they have not already been created
                                    dimNameMdx = "CubePlayerΣColumnSet"
                                    ' An empty name from GetSetUniqueName aborts the rewrite with
                                    ' the original mdx.
                                    dimNameMdx = GetSetUniqueName(dimNameMdx, qtr)
                                    If dimNameMdx = "" Then
                                        Return mdx
                                    End If

                                    ' The set name and flag are stored only once the query is
                                    ' built, so a later empty name leaves the flag unset.
                                    newColumnSetName = dimNameMdx

                                    ' Produces the tokens "SET|<name>|AS|'|<column
                                    ' dimensions>|'|", quoting the original column expression so
                                    ' the new set holds the columns the query already showed.
                                    NewDimLine = ""
                                    NewDimLine &= "SET|"
                                    NewDimLine &= dimNameMdx & "|"
                                    NewDimLine &= "AS|"
                                    NewDimLine &= "'|"
                                    NewDimLine &= colDimensionsString & "|"
                                    NewDimLine &= "'|"
                                End If

                                ' ColumnSet lists the column hierarchies other than measuresHUn,
                                ' used as the Extract target. For strCols {"[Product]", "[Store]"}
                                ' plus the measuresHUn entry, the loop gives "[Product], [Store],
                                ' " and the trim below gives "[Product], [Store]".
                                ColumnSet = ""
                                For c As Integer = 0 To strCols.Count - 1
                                    If strCols(c) <> measuresHUn Then
                                        ColumnSet &= strCols(c) & ", "
                                    End If
                                Next

                                ' Removes the trailing ", "; when every entry was skipped,
                                ' ColumnSet stays empty.
                                If ColumnSet.Length > 2 Then
                                    ColumnSet = ColumnSet.Substring(0, ColumnSet.Length - 2)
                                End If


                                ' One pass per column hierarchy: the hierarchy named in the
                                ' operation record gets one average member per measure, and every
                                ' other hierarchy gets a single average member.
                                For c As Integer = 0 To strCols.Count - 1

                                    withColString = ""
                                    Dim MeasureUniqueName As String = ""

                                    ' If the record's hierarchy could not be resolved, myHeirarchy
                                    ' is Nothing and this access throws, which the Catch turns
                                    ' into returning mdx.
                                    If CType((myHeirarchy), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName.Equals(strCols(c)) Then
                                        ' Replace the current heirarchy unique name with measure unique name.
                                        ' Add a column of calculated measures memebers to the column set.
                                        Dim addedMeasureUniqueNames As String = ""
                                        ' Each measure gets a member averaging that measure over
                                        ' the set's tuples projected onto ColumnSet; the names are
                                        ' gathered into one comma list so the whole group forms a
                                        ' single cross join operand.
                                        For Each measure As QueryMeasure In qtr.QueryMeasures
                                            MeasureUniqueName = ""
                                            MeasureUniqueName = GetSumMemberUniqueName(strCols(c), measure.MeasureCaption, Me.AVG_STRING, qtr)
                                            If MeasureUniqueName = "" Then
                                                Return mdx
                                            End If
                                            Dim calculatedMember As String = ""
                                            calculatedMember &= "'|"

                                            ' Placeholders are substituted below: with set S,
                                            ' ColumnSet "[Product], [Store]" and measure name
                                            ' [Measures].[Sales], the text becomes
                                            ' "'|Avg(Extract(S, [Product], [Store]),
                                            ' [Measures].[Sales])'|".
                                            calculatedMember &= "Avg(Extract(SET_|, " & ColumnSet & "),  MEASURE_|)"

                                            calculatedMember &= "'|"
                                            calculatedMember = Replace(calculatedMember, "MEASURE_|", measure.MeasureName)
                                            calculatedMember = Replace(calculatedMember, "SET_|", dimNameMdx)
                                            ' Member definitions are concatenated without a
                                            ' separator of their own; the trailing "'|" of one
                                            ' member ends its token before the next "MEMBER|"
                                            ' begins.
                                            withColumn &= "MEMBER|" & MeasureUniqueName & "|AS|" & calculatedMember

                                            ' The measure's format string is attached to its
                                            ' average member only for Hyperion servers.
                                            If qtr.SelectedCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Hyperion Then
                                                If measure.FormatString <> "" Then
                                                    withColumn &= ",FORMAT_STRING= '" & measure.FormatString & "'"
                                                End If

                                            End If
                                            If addedMeasureUniqueNames <> "" Then
                                                addedMeasureUniqueNames &= ","
                                            End If
                                            addedMeasureUniqueNames &= MeasureUniqueName
                                        Next measure
                                        ' Adds one colMdxSet entry such as "m1,m2", which is later
                                        ' wrapped as {m1,m2}.
                                        colMdxSet.Add(addedMeasureUniqueNames)

                                    Else
                                        ' Other hierarchies get one member averaging over the
                                        ' whole set, with no measure named in the expression.
                                        MeasureUniqueName = GetMemberUniqueName(strCols(c), Me.AVG_STRING, qtr)
                                        If MeasureUniqueName = "" Then
                                            Return mdx
                                        End If
                                        ' Both branches add exactly one entry per pass, so
                                        ' colMdxSet stays aligned with strCols.
                                        colMdxSet.Add(MeasureUniqueName)
                                        Dim calculatedMember As String = ""
                                        calculatedMember &= "'|"
                                        calculatedMember &= "Avg( SET_|)"

                                        calculatedMember &= "'|"
                                        calculatedMember = Replace(calculatedMember, "SET_|", dimNameMdx)

                                        withColumn &= "MEMBER|" & MeasureUniqueName & "|AS|" & calculatedMember
                                    End If
                                Next c
                            End If

                            ' totalColTitles receives the SET definition only when this call
                            ' created the set.
                            If NewDimLine <> "" Then
                                totalColTitles &= NewDimLine

                            End If


                            ' colMdxSet is empty when no column hierarchies were extracted;
                            ' onColumn then stays empty and the method returns mdx.
                            If colMdxSet.Count > 0 Then


                                ' Common part for the column case.
                                onColumn = ""
                                If qtr.IsNonEmptyDefinedOnColumn Then
                                    onColumn &= "NON EMPTY|"
                                End If


                                ' A reused set starts the union from the original column
                                ' expression, while a newly defined set starts it from the set's
                                ' name.
                                If colSetCreated AndAlso colDimensionsString <> "" Then
                                    onColumn &= "Union" & "(" & colDimensionsString & ","
                                Else
                                    onColumn &= "Union" & "(" & dimNameMdx & ","
                                End If
                                ' Entries are cross joined left to right: one entry gives {a}, and
                                ' two give CrossJoin({a},{b}).
                                Select Case colMdxSet.Count
                                    Case 1
                                        onColumn &= "{"
                                        onColumn &= colMdxSet(0)
                                        onColumn &= "}"
                                    Case 2
                                        onColumn &= "CrossJoin"
                                        onColumn &= "("
                                        onColumn &= "{"
                                        onColumn &= colMdxSet(0)
                                        onColumn &= "}"
                                        onColumn &= ","
                                        onColumn &= "{"
                                        onColumn &= colMdxSet(1)
                                        onColumn &= "}"
                                        onColumn &= ")"
                                    ' For n entries, n-2 "CrossJoin(" prefixes wrap the first
                                    ' pair, and each further entry closes one of them; four
                                    ' entries give
                                    ' CrossJoin(CrossJoin(CrossJoin({a},{b}),{c}),{d}).
                                    Case Else
                                        Dim CrossJoinString As String = ""
                                        CrossJoinString &= "CrossJoin"
                                        CrossJoinString &= "("
                                        CrossJoinString &= "{"
                                        CrossJoinString &= colMdxSet(0)
                                        CrossJoinString &= "}"
                                        CrossJoinString &= ","
                                        CrossJoinString &= "{"
                                        CrossJoinString &= colMdxSet(1)
                                        CrossJoinString &= "}"
                                        CrossJoinString &= ")"
                                        ' Runs n-2 times, so three entries emit a single prefix.
                                        For cj As Integer = 0 To colMdxSet.Count - 3
                                            onColumn &= "CrossJoin"
                                            onColumn &= "("
                                        Next


                                        onColumn &= CrossJoinString

                                        ' Each remaining entry appends ",{x})", closing one prefix
                                        ' from the loop above, so the parentheses balance.
                                        For ci As Integer = 2 To colMdxSet.Count - 1
                                            onColumn &= ","
                                            onColumn &= "{"
                                            onColumn &= colMdxSet(ci)
                                            onColumn &= "}"
                                            onColumn &= ")"
                                        Next
                                End Select

                                ' Closes the Union, so the axis lists the original columns
                                ' followed by the cross join of average members.
                                onColumn &= ")" & "|"

                                ' Properties follow the whole Union, as they did on the original
                                ' column axis.
                                If colDimPropertiesString <> "" Then
                                    onColumn &= "DIMENSION PROPERTIES|"
                                    onColumn &= colDimPropertiesString & "|"
                                End If
                            End If

                        End If


                    ' Same construction as the row case; the record's axis only decides that a
                    ' branch runs, not what it builds.
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.AxisIndexColumn
                        ' The row axis is copied from the existing query with its NON EMPTY and
                        ' properties.
                        If rowDimensionsString <> "" Then
                            onRow = ""
                            If qtr.IsNonEmptyDefinedOnRow Then
                                onRow &= "NON EMPTY|"
                            End If
                            onRow &= rowDimensionsString & "|"
                            If rowDimPropertiesString <> "" Then
                                onRow &= "DIMENSION PROPERTIES|"
                                onRow &= rowDimPropertiesString & "|"
                            End If
                        End If

                        ' Add Column Calculated Measure memebrs on columns.
                        If colDimensionsString <> "" Then
                            Dim strCols As New GarroTix.Strings.CPStrings
                            Dim withColString As String = ""
                            Dim dimNameMdx As String = ""
                            Dim NewDimLine As String = ""
                            Dim colMdxSet As New GarroTix.Strings.CPStrings
                            Dim ColumnSet As String = ""

                            ' Fills strCols with the column hierarchy unique names, as in the row
                            ' case.
                            qtr.ExtractColumnDimensions(strCols, True)


                            ' Create a Set of column Dimensions and add measures to each member and create a column list that is not a measure for each and set
                            If Not strCols Is Nothing AndAlso strCols.Count > 0 Then
                                ' Reuses or creates the column set as in the row case; a reused
                                ' set emits no SET definition.
                                If CPcolumnSetCreated Then
                                    dimNameMdx = CPcolumnSetCreatedName
                                    NewDimLine = ""
                                    colSetCreated = True
                                Else
                                    ' Create a Set of column Dimensions if they have not already been created
                                    dimNameMdx = "CubePlayerΣColumnSet"
                                    ' An empty set name returns the original mdx.
                                    dimNameMdx = GetSetUniqueName(dimNameMdx, qtr)
                                    If dimNameMdx = "" Then
                                        Return mdx
                                    End If

                                    newColumnSetName = dimNameMdx

                                    NewDimLine = ""
                                    NewDimLine &= "SET|"
                                    NewDimLine &= dimNameMdx & "|"
                                    NewDimLine &= "AS|"
                                    NewDimLine &= "'|"
                                    NewDimLine &= colDimensionsString & "|"
                                    NewDimLine &= "'|"
                                End If

                                ' The same comma list of the hierarchies other than measuresHUn,
                                ' used inside Extract.
                                ColumnSet = ""
                                For c As Integer = 0 To strCols.Count - 1
                                    If strCols(c) <> measuresHUn Then
                                        ColumnSet &= strCols(c) & ", "
                                    End If
                                Next

                                If ColumnSet.Length > 2 Then
                                    ColumnSet = ColumnSet.Substring(0, ColumnSet.Length - 2)
                                End If

                                For c As Integer = 0 To strCols.Count - 1

                                    withColString = ""
                                    Dim MeasureUniqueName As String = ""

                                    ' Throws through to the Catch if the record's hierarchy was
                                    ' not resolved.
                                    If CType((myHeirarchy), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName.Equals(strCols(c)) Then
                                        ' Replace the current heirarchy unique name with measure unique name.
                                        ' Add a column of calculated measures memebers to the column set.
                                        Dim addedMeasureUniqueNames As String = ""
                                        For Each measure As QueryMeasure In qtr.QueryMeasures
                                            MeasureUniqueName = ""
                                            MeasureUniqueName = GetSumMemberUniqueName(strCols(c), measure.MeasureCaption, Me.AVG_STRING, qtr)
                                            If MeasureUniqueName = "" Then
                                                Return mdx
                                            End If
                                            Dim calculatedMember As String = ""
                                            calculatedMember &= "'|"

                                            ' Per-measure average over the extracted column
                                            ' tuples, with placeholders replaced below.
                                            calculatedMember &= "Avg(Extract(SET_|, " & ColumnSet & "),  MEASURE_|)"

                                            calculatedMember &= "'|"
                                            calculatedMember = Replace(calculatedMember, "MEASURE_|", measure.MeasureName)
                                            calculatedMember = Replace(calculatedMember, "SET_|", dimNameMdx)
                                            withColumn &= "MEMBER|" & MeasureUniqueName & "|AS|" & calculatedMember

                                            ' The format string is carried over only for Hyperion.
                                            If qtr.SelectedCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Hyperion Then
                                                If measure.FormatString <> "" Then
                                                    withColumn &= ",FORMAT_STRING= '" & measure.FormatString & "'"
                                                End If
                                            End If
                                            If addedMeasureUniqueNames <> "" Then
                                                addedMeasureUniqueNames &= ","
                                            End If
                                            addedMeasureUniqueNames &= MeasureUniqueName
                                        Next measure
                                        ' One cross join operand for the whole group of measure
                                        ' averages.
                                        colMdxSet.Add(addedMeasureUniqueNames)
                                    Else
                                        ' Single set-wide average for every other hierarchy.
                                        MeasureUniqueName = GetMemberUniqueName(strCols(c), Me.AVG_STRING, qtr)
                                        If MeasureUniqueName = "" Then
                                            Return mdx
                                        End If
                                        colMdxSet.Add(MeasureUniqueName)
                                        Dim calculatedMember As String = ""
                                        calculatedMember &= "'|"
                                        calculatedMember &= "Avg( SET_|)"

                                        calculatedMember &= "'|"
                                        calculatedMember = Replace(calculatedMember, "SET_|", dimNameMdx)

                                        withColumn &= "MEMBER|" & MeasureUniqueName & "|AS|" & calculatedMember
                                    End If
                                Next c
                            End If

                            ' Only a newly created set contributes its definition.
                            If NewDimLine <> "" Then
                                totalColTitles &= NewDimLine

                            End If


                            ' Without operands there is no new column axis.
                            If colMdxSet.Count > 0 Then

                                ' Common part for the column case.
                                onColumn = ""
                                If qtr.IsNonEmptyDefinedOnColumn Then
                                    onColumn &= "NON EMPTY|"
                                End If

                                ' A reused set starts the union from the column expression, and a
                                ' new set starts it from its name.
                                If colSetCreated AndAlso colDimensionsString <> "" Then
                                    onColumn &= "Union" & "(" & colDimensionsString & ","
                                Else
                                    onColumn &= "Union" & "(" & dimNameMdx & ","
                                End If
                                ' Same left-nested cross join as in the row case.
                                Select Case colMdxSet.Count
                                    Case 1
                                        onColumn &= "{"
                                        onColumn &= colMdxSet(0)
                                        onColumn &= "}"
                                    Case 2
                                        onColumn &= "CrossJoin"
                                        onColumn &= "("
                                        onColumn &= "{"
                                        onColumn &= colMdxSet(0)
                                        onColumn &= "}"
                                        onColumn &= ","
                                        onColumn &= "{"
                                        onColumn &= colMdxSet(1)
                                        onColumn &= "}"
                                        onColumn &= ")"
                                    Case Else

                                        Dim CrossJoinString As String = ""
                                        CrossJoinString &= "CrossJoin"
                                        CrossJoinString &= "("
                                        CrossJoinString &= "{"
                                        CrossJoinString &= colMdxSet(0)
                                        CrossJoinString &= "}"
                                        CrossJoinString &= ","
                                        CrossJoinString &= "{"
                                        CrossJoinString &= colMdxSet(1)
                                        CrossJoinString &= "}"
                                        CrossJoinString &= ")"
                                        ' Emits n-2 prefixes, each closed by the loop below.
                                        For cj As Integer = 0 To colMdxSet.Count - 3
                                            onColumn &= "CrossJoin"
                                            onColumn &= "("
                                        Next


                                        onColumn &= CrossJoinString

                                        For ci As Integer = 2 To colMdxSet.Count - 1
                                            onColumn &= ","
                                            onColumn &= "{"
                                            onColumn &= colMdxSet(ci)
                                            onColumn &= "}"
                                            onColumn &= ")"
                                        Next
                                End Select

                                ' Closes the Union opened above.
                                onColumn &= ")" & "|"

                                ' Properties follow the union.
                                If colDimPropertiesString <> "" Then
                                    onColumn &= "DIMENSION PROPERTIES|"
                                    onColumn &= colDimPropertiesString & "|"
                                End If
                            End If
                        End If


                End Select
                ' An empty onColumn covers the filter axis, a query with no column dimensions and
                ' a query with no operands; the query is then left as it was.
                If onColumn = "" Then
                    Return mdx

                End If

                Dim myNewMdx As String = ""

                ' Only one WITH keyword is written. The existing WITH clause comes first, then the
                ' new SET definition, then the average members, and WITH is added before a part
                ' only when nothing came before it.
                If qtr.WithClause <> "" Then
                    myNewMdx &= "WITH|" & qtr.WithClause & "|"
                End If
                If totalColTitles <> "" Then
                    If myNewMdx = "" Then
                        myNewMdx &= "WITH|"
                    End If
                    myNewMdx &= totalColTitles & "|"

                End If

                If withColumn <> "" Then
                    If myNewMdx = "" Then
                        myNewMdx &= "WITH|"
                    End If
                    myNewMdx &= withColumn & "|"

                End If
                If myTab <> "" Then
                    If myNewMdx = "" Then
                        myNewMdx &= "WITH|"
                    End If
                    myNewMdx &= myTab & "|"
                End If


                If myNewMdx <> "" Then
                    ' The WITH section passes through GetWithMdx before SELECT is appended, so
                    ' only that part is handled there.
                    myNewMdx = Me.GetWithMdx(myNewMdx)
                End If

                ' Axis 0 always carries the rewritten column expression; axis 1 is written only
                ' when the original query had rows.
                myNewMdx &= "SELECT|"
                myNewMdx &= onColumn & "|"
                myNewMdx &= "ON AXIS(0)|"
                If onRow <> "" Then
                    myNewMdx &= ",|"
                    myNewMdx &= onRow & "|"
                    myNewMdx &= "ON AXIS(1)|"
                End If

                ' The cube name and WHERE clause come from the existing query, so slicing stays as
                ' it was.
                myNewMdx &= "FROM|"
                myNewMdx &= qtr.CubeName & "|"
                If qtr.WhereClause <> "" Then
                    myNewMdx &= "WHERE|" & qtr.WhereClause
                End If
                ' The whole pipe-separated text goes through OptimizeMdxCommand; CELL PROPERTIES
                ' is appended afterwards, so it is not part of that pass.
                myNewMdx = CommonRoutines.OptimizeMdxCommand(myNewMdx)
                If qtr.CellPropertiesClause <> "" Then
                    myNewMdx &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & qtr.CellPropertiesClause
                End If
                ' Any previous internal history entry is dropped before a new one may be made.
                If Not Me.mvarQueryInternalBase Is Nothing Then
                    mvarQueryInternalBase = Nothing
                End If
                If Not Me.mvarQueryHistories Is Nothing Then
                    ' A history entry of the average drill type is made only when
                    ' mvarQueryHistories exists, and it shares that object's parent.
                    Me.mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(Me.mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrill_Average)
                    With Me.mvarQueryInternalBase
                        ' Strips the measures prefix, dots and brackets from myIndex:
                        ' "[Measures].[Unit Sales]" becomes ".[Unit Sales]", then "[Unit Sales]",
                        ' then "Unit Sales]", then "Unit Sales".
                        .ShortName = Replace(myIndex, "[Measures]", "")
                        .ShortName = Replace(.ShortName, ".", "")
                        .ShortName = Replace(.ShortName, "[", "")
                        .ShortName = Replace(.ShortName, "]", "")
                        .ItemUniqueName = myIndex
                        ' The friendly name is the localized caption followed by the short name in
                        ' parentheses, such as "<caption>(Unit Sales)".
                        .FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_AVERAGE_CALCULATIONS & "(" & Me.mvarQueryInternalBase.ShortName & ")"
                    End With

                End If

                ' Storing the name here makes the next call take the reuse path, skipping the SET
                ' definition and referring to this name.
                If newColumnSetName <> "" Then
                    CPcolumnSetCreatedName = newColumnSetName
                    CPcolumnSetCreated = True
                End If

                Return myNewMdx
            End If
        Catch ex As Exception
            ' Any exception while building, such as a short operation record or an unresolved
            ' hierarchy, falls back to the incoming mdx.
            Return mdx
        End Try

    End Function
#End Region

End Class
End Namespace
