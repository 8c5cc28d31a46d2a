' Builds an MDX query that adds grand-total rows or columns to the current cube player table
' query. It reads one stored setting from qtr.TableOperationsList, which names a measure, a sum
' member, a hierarchy and an axis. It then wraps the existing column and row axis sets of qtr in
' named sets and defines calculated members that sum or aggregate over them. The WITH text is
' assembled as "|" separated fragments and passed to GetWithMdx. The SELECT, FROM and WHERE parts
' are then added, and the whole command goes to CommonRoutines.OptimizeMdxCommand. On success the
' method also replaces mvarQueryInternalBase with a QueryHistory entry that describes the sum
' calculation, so code that reads that field should do so after this call.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.CP3

Imports GarroTix.Common.Tooltips

Imports GarroTix.Strings

Imports GarroTix.Controls.ControlBase.BaseGrid
Imports GarroTix.Controls.ControlBase.CPGrid

Imports GarroTix.Controls.ControlBase.DataGrid
Imports GarroTix.Controls.ControlBase.DataGrid.DataCell

Imports System.Data.SqlClient

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Client
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource
    Implements IQueryGridSyle

    ''' <summary>
    ''' Builds a grand-total query from the stored total settings. Returns the original mdx when the
    ''' settings are absent, unreadable or incomplete, or when an exception is thrown. Returns
    ''' Nothing when a set or member name cannot be built, or when no column axis results, so
    ''' callers must handle both outcomes.
    ''' </summary>
    Public Function OnSumAll_Only(ByVal qtr As QueryTableResult, ByVal mdx As String, ByVal neesRowMdx As Boolean, ByVal needRowsMdx As Boolean, ByVal needRowSet As Boolean, ByVal needColumnSet As Boolean, ByVal rowSetName As String, ByVal columnSetName As String) As String
        Dim mdxSumAll As String = ""
        ' Holds the stored measure. It is used later as the summed measure on the column side in
        ' the row-axis case, as the key for the format string lookup, and as the source of the
        ' history entry's names.
        Dim measureUniqueName As String = ""
        ' Holds the sum member name from the settings until the axis loops below clear it and
        ' reuse it for generated member names.
        Dim measureSumAllMemberUniqueName As String = ""
        ' Starts at -1 as a not-set marker. CType lets the integer be stored in the enum-typed
        ' variable.
        Dim dimensionIndex As TableAxisIndexEnum = CType(-1, TableAxisIndexEnum)
        ' The hierarchy named in the settings. Each axis loop compares its UniqueName with every
        ' extracted hierarchy to decide which one gets sum members instead of Total members.
        Dim hr As Heirarchy = Nothing

        ' qtr must not be Nothing: this check runs outside the Try, so a Nothing qtr throws to the
        ' caller instead of falling back to mdx.
        If qtr.TableOperationsList Is Nothing Then
            Return mdx
        Else
            ' An empty list is treated the same as a missing one, and the query text is handed
            ' back unchanged.
            If qtr.TableOperationsList.Count < 1 Then
                Return mdx
            End If
        End If

        Try
            If qtr Is Nothing Then qtr = qtr
            ' Reads the entry selected by IndexKK. From here on, any exception is caught and the
            ' original mdx is returned.
            Dim sumAllString As String = qtr.TableOperationsList.Item(IndexKK)
            ' The entry is split on "||||" and fields 1 to 4 are read: measure, sum member,
            ' hierarchy and axis name. An entry with fewer than five fields throws, and the Catch
            ' returns the original mdx.
            Dim names() As String = Split(sumAllString, "||||")
            If names.Length > 0 Then
                measureUniqueName = names(1)
                measureSumAllMemberUniqueName = names(2)
                ' The hierarchy is resolved on mvarCurrentCube. A Nothing result is caught by the
                ' first check below, which returns mdx unchanged.
                hr = Me.mvarCurrentCube.GetHeirarchyFromString(names(3))
                ' An axis name other than the three below leaves the column axis as the default.
                dimensionIndex = TableAxisIndexEnum.AxisIndexColumn
                ' Axis names are matched as whole strings, so the stored text must match one of
                ' these three names exactly.
                If names(4) = "AxisIndexColumn" Then
                    dimensionIndex = TableAxisIndexEnum.AxisIndexColumn
                ElseIf names(4) = "AxisIndexRow" Then
                    dimensionIndex = TableAxisIndexEnum.AxisIndexRow
                ElseIf names(4) = "AxisIndexFilter" Then
                    ' A filter axis matches neither Case below, so mdxAxis0 stays empty and the
                    ' method returns Nothing.
                    dimensionIndex = TableAxisIndexEnum.AxisIndexFilter
                End If
            End If
            ' The checks run in this order: hierarchy, measure, sum member, axis. The first empty
            ' or missing value returns mdx before any query text is built.
            If hr Is Nothing Then
                Return mdx
            End If

            If measureUniqueName = "" Then
                Return mdx

            End If

            If measureSumAllMemberUniqueName = "" Then
                Return mdx

            End If


            If dimensionIndex = -1 Then
                Return mdx

            End If

            ' Set texts without DIMENSION PROPERTIES. An empty one means that axis is skipped by
            ' the sections below.
            Dim rowSet As String = ""
            Dim columnSet As String = ""
            Dim rowHeaderSet As String = ""
            Dim headerSet As String = ""

            ' A query with no axis objects leaves both sets empty. No axis text is built, and the
            ' method reaches the axis 0 check and returns Nothing.
            If qtr.QueryAxisObjects.Count > 0 Then
                ' Axis 0 is the column axis and axis 1 the row axis. Dimension properties are
                ' stripped here and appended again after the Union, because the set text is
                ' wrapped inside a named set.
                columnSet = qtr.QueryAxisObjects(0).NoDimensionPropertiesString
                headerSet += qtr.QueryAxisObjects(0).DimensionPropertiesString(True)
            End If
            ' With only one axis object, rowSet stays empty and the result has a column axis only.
            If qtr.QueryAxisObjects.Count > 1 Then
                rowSet = qtr.QueryAxisObjects(1).NoDimensionPropertiesString
                rowHeaderSet += qtr.QueryAxisObjects(1).DimensionPropertiesString(True)
            End If

            ' mdxAxis0 and mdxAxis1 collect the column and row axis text. mdxWith collects the
            ' named sets and additionalWithClause the calculated members, kept apart so that the
            ' sets can be written before the members that use them.
            Dim mdxAxis0 As String = ""
            Dim mdxAxis1 As String = ""
            Dim mdxWith As String = ""
            Dim additionalWithClause As String = ""

            ' The settings axis decides where per-measure sum members are built. For the column
            ' axis, the rows get plain Total members and the columns get one sum member per query
            ' measure. For the row axis, the rows get the per-measure members and the columns a
            ' single sum member.
            Select Case dimensionIndex
                Case TableAxisIndexEnum.AxisIndexColumn
                    ' Rows are totalled only when the query has a row axis. A column-only query
                    ' goes straight to the column section.
                    If rowSet <> "" Then
                        ' Receives the hierarchy names found on the row axis. Each entry drives
                        ' one total member and one position in the totals tuple.
                        Dim rowdims As New CPStrings
                        Dim sumRowSetName As String = ""
                        Dim mdxRowSetWith As String = ""
                        ' Gets one total member name per row hierarchy, in axis order, for the
                        ' CrossJoin tuple built further down.
                        Dim rowSetFriendly As New CPStrings
                        Dim sumAllRowString As String = ""
                        ' Passes False, unlike the other three extractions, which pass True.
                        qtr.ExtractRowDimensions(rowdims, False)
                        ' When no hierarchies are found, no set or members are defined and
                        ' rowSetFriendly stays empty, so the row axis is left out of the result.
                        If Not rowdims Is Nothing AndAlso rowdims.Count > 0 Then
                            ' The base name is passed to GetSetUniqueName, and its result is the
                            ' name used both in the SET definition and as the first argument of
                            ' the Union.
                            sumRowSetName += "CubePlayerΣRowSet"
                            sumRowSetName = GetSetUniqueName(sumRowSetName, qtr)
                            ' An empty name returns Nothing, like every other failed name lookup
                            ' in this method.
                            If sumRowSetName = "" Then
                                GoTo exitVB
                            End If

                            ' Every fragment is separated by "|". Keep this convention when adding
                            ' pieces, because all fragments are joined and passed on in the same
                            ' form.
                            mdxRowSetWith += "SET" & "|"
                            ' For a set named N and a row set {R}, the fragments read
                            ' SET|N|AS|'|{R}|'|, so the set expression sits between single quotes.
                            mdxRowSetWith += sumRowSetName & "|"
                            mdxRowSetWith += "AS" & "|"
                            mdxRowSetWith += "'" & "|"
                            mdxRowSetWith += rowSet & "|"
                            mdxRowSetWith += "'" & "|"

                            ' One calculated member per row hierarchy, each aggregating that
                            ' hierarchy over the named row set.
                            For ii As Integer = 0 To rowdims.Count - 1
                                sumAllRowString = ""
                                sumAllRowString = GetMemberUniqueName(rowdims(ii), "Total", qtr)
                                If sumAllRowString = "" Then
                                    ' Leaves the whole method with Nothing, not just this loop.
                                    GoTo exitVB
                                End If
                                ' The name is added before its aggregate is built, so the tuple
                                ' order and the order of the MEMBER definitions match.
                                rowSetFriendly.Add(sumAllRowString)

                                Dim AggAllRow As String = ""
                                ' Only the two listed server types produce an aggregate
                                ' expression. SQL Server 2000 sums the set's current members, and
                                ' later Analysis Services aggregates the hierarchy extracted from
                                ' the set.
                                Select Case qtr.SelectedCube.ServerType
                                    Case OlapServerType.Microsoft_SQL_Server_2000_Analysis_Service
                                        AggAllRow += "'" & "|"
                                        AggAllRow += "Sum(Generate(SET_|,{" & "DIMENSION_|" & ".CurrentMember}))"
                                        AggAllRow += "'" & "|"

                                        ' The placeholders end in "|", so each replacement also
                                        ' drops that separator. With set N and hierarchy [D], the
                                        ' text becomes '|Sum(Generate(N,{[D].CurrentMember}))'|.
                                        AggAllRow = Replace(AggAllRow, "DIMENSION_|", rowdims(ii))
                                        AggAllRow = Replace(AggAllRow, "SET_|", sumRowSetName)
                                    Case OlapServerType.Microsoft_SQL_Server_Analysis_Service
                                        AggAllRow += "'" & "|"
                                        ' With set N and hierarchy [D], the text becomes
                                        ' '|Aggregate(Extract(N,[D]))'|, aggregating the
                                        ' hierarchy's members taken from the named set.
                                        AggAllRow += "Aggregate(Extract(SET_|,DIMENSION_|))"
                                        AggAllRow += "'" & "|"

                                        AggAllRow = Replace(AggAllRow, "DIMENSION_|", rowdims(ii))
                                        AggAllRow = Replace(AggAllRow, "SET_|", sumRowSetName)
                                End Select

                                ' Each total member is defined against the named set, so the set
                                ' must be emitted in the WITH clause before these members.
                                additionalWithClause += "MEMBER" & "|" & sumAllRowString & "|" & "AS" & "|" & AggAllRow
                            Next
                        End If

                        ' mdxRowSetWith is still empty when no row hierarchies were found, so no
                        ' set is added in that case.
                        If mdxRowSetWith <> "" Then mdxWith += mdxRowSetWith

                        ' The total tuple is unioned after the original rows, so the totals line
                        ' comes last on the axis.
                        If rowSetFriendly.Count > 0 Then
                            ' NON EMPTY is kept only when the original row axis had it, so empty
                            ' rows are suppressed as before.
                            mdxAxis1 = ""
                            If qtr.IsNonEmptyDefinedOnRow Then mdxAxis1 += "NON EMPTY" & "|"
                            ' For a single row hierarchy with total member T, the finished axis
                            ' text is Union(N,{T})| followed by any DIMENSION PROPERTIES.
                            mdxAxis1 += "Union" & "(" & sumRowSetName & ","
                            Select Case rowSetFriendly.Count
                                Case 1
                                    mdxAxis1 += "{" & rowSetFriendly(0) & "}"
                                ' Two hierarchies give Union(N,CrossJoin({T1},{T2})), a single
                                ' totals tuple across both hierarchies.
                                Case 2
                                    mdxAxis1 += "CrossJoin" & "("
                                    mdxAxis1 += "{" & rowSetFriendly(0) & "}"
                                    mdxAxis1 += "," & "{" & rowSetFriendly(1) & "}"
                                    mdxAxis1 += ")"

                                ' Nests CrossJoin to the left. With four members a, b, c, d, it
                                ' first writes two "CrossJoin(" openers, then
                                ' "CrossJoin({a},{b})", then ",{c})" and ",{d})". The result is
                                ' CrossJoin(CrossJoin(CrossJoin({a},{b}),{c}),{d}).
                                Case Is > 2
                                    Dim lastOneString As String = ""
                                    Dim lastOneIndex As Integer = 0
                                    lastOneString += "CrossJoin" & "("
                                    lastOneString += "{" & rowSetFriendly(0) & "}"
                                    lastOneString += "," & "{" & rowSetFriendly(1) & "}"
                                    lastOneString += ")"

                                    ' Inside this Case the count is at least 3, so lastOneIndex is
                                    ' never negative here.
                                    lastOneIndex = rowSetFriendly.Count - 3
                                    If lastOneIndex >= 0 Then
                                        For ii As Integer = 2 To rowSetFriendly.Count - 1
                                            mdxAxis1 += "CrossJoin" & "("
                                        Next
                                        mdxAxis1 += lastOneString
                                        For ii As Integer = 2 To rowSetFriendly.Count - 1
                                            mdxAxis1 += "," & "{" & rowSetFriendly(ii) & "}"
                                            mdxAxis1 += ")"
                                        Next
                                    End If
                            End Select
                            ' Closes the Union opened above. The opener count and closer count
                            ' must stay equal.
                            mdxAxis1 += ")" & "|"

                            ' DIMENSION PROPERTIES follows the closing parenthesis of the Union,
                            ' so it applies to the whole axis, totals row included.
                            If rowHeaderSet <> "" Then
                                mdxAxis1 += "DIMENSION PROPERTIES" & "|"
                                mdxAxis1 += rowHeaderSet & "|"
                            End If
                        End If
                    End If
                    ' Runs after the row section in the same Case, so the row set and its members
                    ' are already in mdxWith and additionalWithClause before the column ones are
                    ' appended.
                    If columnSet <> "" Then
                        Dim columnDims As New CPStrings
                        Dim sumAllColumnString As String = ""
                        Dim sumColumnSetName As String = ""
                        Dim columnSetFriendly As New CPStrings
                        Dim mdxColumnSetWith As String = ""


                        ' On the column axis, each measure's sum member is defined on the
                        ' hierarchy named in the settings.
                        qtr.ExtractColumnDimensions(columnDims, True)
                        ' The columns use the same rule as the rows: no extracted hierarchies
                        ' means no set and no members for this axis.
                        If Not columnDims Is Nothing AndAlso columnDims.Count > 0 Then
                            sumColumnSetName += "CubePlayerΣColumnSet"
                            ' Built the same way as the row set name, from its own base name, so
                            ' the two named sets get separate names.
                            sumColumnSetName = GetSetUniqueName(sumColumnSetName, qtr)
                            If sumColumnSetName = "" Then
                                GoTo exitVB
                            End If


                            mdxColumnSetWith += "SET" & "|"
                            mdxColumnSetWith += sumColumnSetName & "|"
                            mdxColumnSetWith += "AS" & "|"
                            mdxColumnSetWith += "'" & "|"
                            mdxColumnSetWith += columnSet & "|"
                            mdxColumnSetWith += "'" & "|"

                            ' Each column hierarchy yields one entry in columnSetFriendly: either
                            ' a comma list of per-measure sum members or a single Total member.
                            For ii As Integer = 0 To columnDims.Count - 1
                                sumAllColumnString = ""
                                measureSumAllMemberUniqueName = ""
                                ' This is an exact, case-sensitive comparison of unique names, so
                                ' a hierarchy spelled differently in the settings gets Total
                                ' members instead of per-measure sums.
                                If hr.UniqueName.Equals(columnDims(ii)) Then
                                    ' One sum member is built per query measure. Each one sums
                                    ' that measure over the column set.
                                    For Each QueryMeasure As QueryMeasure In qtr.QueryMeasures
                                        measureSumAllMemberUniqueName = ""
                                        ' Overwrites the sum member name read from the settings.
                                        ' From here on the name holds the per-measure member.
                                        measureSumAllMemberUniqueName = GetSumMemberUniqueName(columnDims(ii), QueryMeasure.MeasureCaption, SUMA_STRING, qtr)

                                        If measureSumAllMemberUniqueName = "" Then
                                            GoTo exitVB
                                        End If

                                        Dim AggAllColumn As String = ""
                                        AggAllColumn += "'" & "|"
                                        ' With set N and measure [Measures].[Qty], the text
                                        ' becomes '|Sum(Generate(N,{[Measures].[Qty]}))'|, the
                                        ' measure summed over every tuple of the column set.
                                        AggAllColumn += "Sum(Generate(SET_|,{" & "MEASURE_|" & "}))"
                                        AggAllColumn += "'" & "|"
                                        AggAllColumn = Replace(AggAllColumn, "MEASURE_|", QueryMeasure.MeasureName)
                                        AggAllColumn = Replace(AggAllColumn, "SET_|", sumColumnSetName)

                                        ' Each measure's member is appended right away, so the
                                        ' members appear in the order of qtr.QueryMeasures.
                                        additionalWithClause += "MEMBER" & "|" & measureSumAllMemberUniqueName & "|" & "AS" & "|" & AggAllColumn
                                        ' FORMAT_STRING is added only for later Analysis Services.
                                        ' It must directly follow the member expression it belongs
                                        ' to.
                                        If qtr.SelectedCube.ServerType = OlapServerType.Microsoft_SQL_Server_Analysis_Service Then
                                            If Not QueryMeasure.FormatString = "" Then additionalWithClause += ",FORMAT_STRING= '" & QueryMeasure.FormatString & "'"
                                        End If
                                        ' Joins the per-measure members with commas. For two
                                        ' measures the result is "m1,m2", which becomes a single
                                        ' {m1,m2} element of the CrossJoin below.
                                        If sumAllColumnString = "" Then
                                        Else
                                            sumAllColumnString += ","
                                        End If
                                        sumAllColumnString += measureSumAllMemberUniqueName
                                    Next
                                    ' The whole comma list is added as one entry, so the tuple
                                    ' keeps one position per hierarchy.
                                    columnSetFriendly.Add(sumAllColumnString)
                                Else
                                    ' Every other hierarchy on the axis gets a single Total
                                    ' member.
                                    sumAllColumnString = GetMemberUniqueName(columnDims(ii), "Total", qtr)
                                    If sumAllColumnString = "" Then
                                        GoTo exitVB
                                    End If
                                    columnSetFriendly.Add(sumAllColumnString)

                                    Dim AggAllColumn As String = ""
                                    ' Uses the same server-type split as the row totals: Sum over
                                    ' CurrentMember for SQL Server 2000, Aggregate over Extract
                                    ' for later Analysis Services.
                                    Select Case qtr.SelectedCube.ServerType
                                        Case OlapServerType.Microsoft_SQL_Server_2000_Analysis_Service
                                            AggAllColumn += "'" & "|"
                                            AggAllColumn += "Sum(Generate(SET_|,{" & "DIMENSION_|" & ".CurrentMember}))"
                                            AggAllColumn += "'" & "|"

                                            AggAllColumn = Replace(AggAllColumn, "DIMENSION_|", columnDims(ii))
                                            AggAllColumn = Replace(AggAllColumn, "SET_|", sumColumnSetName)
                                        Case OlapServerType.Microsoft_SQL_Server_Analysis_Service
                                            AggAllColumn += "'" & "|"
                                            AggAllColumn += "Aggregate(Extract(SET_|,DIMENSION_|))"
                                            AggAllColumn += "'" & "|"

                                            AggAllColumn = Replace(AggAllColumn, "DIMENSION_|", columnDims(ii))
                                            AggAllColumn = Replace(AggAllColumn, "SET_|", sumColumnSetName)
                                    End Select

                                    ' Defines the Total member with the aggregate built above,
                                    ' written directly after the previous member.
                                    additionalWithClause += "MEMBER" & "|" & sumAllColumnString & "|" & "AS" & "|" & AggAllColumn
                                End If
                            Next
                        End If

                        If mdxColumnSetWith <> "" Then mdxWith += mdxColumnSetWith

                        ' When no member was added, mdxAxis0 stays empty and the method returns
                        ' Nothing further down.
                        If columnSetFriendly.Count > 0 Then
                            mdxAxis0 = ""

                            If qtr.IsNonEmptyDefinedOnColumn Then mdxAxis0 += "NON EMPTY" & "|"
                            ' As on the rows, the named column set is the first Union argument, so
                            ' the totals column comes after all original columns.
                            mdxAxis0 += "Union" & "(" & sumColumnSetName & ","
                            Select Case columnSetFriendly.Count
                                Case 1
                                    mdxAxis0 += "{" & columnSetFriendly(0) & "}"
                                Case 2
                                    mdxAxis0 += "CrossJoin" & "("
                                    mdxAxis0 += "{" & columnSetFriendly(0) & "}"
                                    mdxAxis0 += "," & "{" & columnSetFriendly(1) & "}"
                                    mdxAxis0 += ")"

                                ' This uses the same nesting as on the rows. With three entries x,
                                ' y, z, it writes one opener, then CrossJoin({x},{y}), then
                                ' ",{z})", which gives CrossJoin(CrossJoin({x},{y}),{z}).
                                Case Is > 2
                                    Dim lastOneString As String = ""
                                    Dim lastOneIndex As Integer = 0
                                    lastOneString += "CrossJoin" & "("
                                    lastOneString += "{" & columnSetFriendly(0) & "}"
                                    lastOneString += "," & "{" & columnSetFriendly(1) & "}"
                                    lastOneString += ")"

                                    lastOneIndex = columnSetFriendly.Count - 3
                                    If lastOneIndex >= 0 Then
                                        For ii As Integer = 2 To columnSetFriendly.Count - 1
                                            mdxAxis0 += "CrossJoin" & "("
                                        Next
                                        mdxAxis0 += lastOneString
                                        For ii As Integer = 2 To columnSetFriendly.Count - 1
                                            mdxAxis0 += "," & "{" & columnSetFriendly(ii) & "}"
                                            mdxAxis0 += ")"
                                        Next
                                    End If
                            End Select

                            mdxAxis0 += ")" & "|"

                            ' The column axis DIMENSION PROPERTIES are restored after the Union,
                            ' as on the rows.
                            If headerSet <> "" Then
                                mdxAxis0 += "DIMENSION PROPERTIES" & "|"
                                mdxAxis0 += headerSet & "|"
                            End If
                        End If
                    End If
                ' The row section still runs before the column section here, so mdxWith lists the
                ' row set before the column set in both cases.
                Case TableAxisIndexEnum.AxisIndexRow
                    If rowSet <> "" Then
                        Dim rowDims As New CPStrings
                        Dim sumAllRowString As String = ""
                        Dim sumRowSetName As String = ""
                        Dim rowSetFriendly As New CPStrings
                        Dim mdxRowSetWith As String = ""

                        ' On the row axis, the per-measure sum members go on the rows instead.
                        qtr.ExtractRowDimensions(rowDims, True)
                        ' An empty extraction skips the set and members and leaves the row axis
                        ' out of the result.
                        If Not rowDims Is Nothing AndAlso rowDims.Count > 0 Then
                            sumRowSetName += "CubePlayerΣRowSet"
                            sumRowSetName = GetSetUniqueName(sumRowSetName, qtr)
                            If sumRowSetName = "" Then
                                GoTo exitVB
                            End If

                            mdxRowSetWith += "SET" & "|"
                            mdxRowSetWith += sumRowSetName & "|"
                            mdxRowSetWith += "AS" & "|"
                            mdxRowSetWith += "'" & "|"
                            mdxRowSetWith += rowSet & "|"
                            mdxRowSetWith += "'" & "|"

                            For ii As Integer = 0 To rowDims.Count - 1
                                sumAllRowString = ""
                                measureSumAllMemberUniqueName = ""
                                ' The settings hierarchy on the rows gets one entry holding the
                                ' comma-joined per-measure sum members, the way the matching
                                ' column hierarchy does in the column case.
                                If hr.UniqueName.Equals(rowDims(ii)) Then
                                    For Each QueryMeasure As QueryMeasure In qtr.QueryMeasures
                                        measureSumAllMemberUniqueName = ""
                                        measureSumAllMemberUniqueName = GetSumMemberUniqueName(rowDims(ii), QueryMeasure.MeasureCaption, SUMA_STRING, qtr)

                                        If measureSumAllMemberUniqueName = "" Then
                                            GoTo exitVB
                                        End If

                                        Dim AggAllRow As String = ""
                                        AggAllRow += "'" & "|"
                                        ' With set N and measure m, the text becomes
                                        ' '|Sum(Generate(N,{m}))'|, each query measure summed over
                                        ' the row set.
                                        AggAllRow += "Sum(Generate(SET_|,{" & "MEASURE_|" & "}))"
                                        AggAllRow += "'" & "|"
                                        AggAllRow = Replace(AggAllRow, "MEASURE_|", QueryMeasure.MeasureName)
                                        AggAllRow = Replace(AggAllRow, "SET_|", sumRowSetName)

                                        additionalWithClause += "MEMBER" & "|" & measureSumAllMemberUniqueName & "|" & "AS" & "|" & AggAllRow
                                        If qtr.SelectedCube.ServerType = OlapServerType.Microsoft_SQL_Server_Analysis_Service Then
                                            If Not QueryMeasure.FormatString = "" Then additionalWithClause += ",FORMAT_STRING= '" & QueryMeasure.FormatString & "'"
                                        End If
                                        ' This uses the same comma join as the column case. For
                                        ' measures m1 and m2 the row entry is m1,m2, which is
                                        ' later wrapped as {m1,m2}.
                                        If sumAllRowString = "" Then
                                        Else
                                            sumAllRowString += ","
                                        End If
                                        sumAllRowString += measureSumAllMemberUniqueName
                                    Next
                                    rowSetFriendly.Add(sumAllRowString)
                                Else
                                    ' Every other row hierarchy gets a Total member, aggregated
                                    ' over the named row set by server type.
                                    sumAllRowString = GetMemberUniqueName(rowDims(ii), "Total", qtr)
                                    If sumAllRowString = "" Then
                                        GoTo exitVB
                                    End If
                                    rowSetFriendly.Add(sumAllRowString)

                                    Dim AggAllRow As String = ""
                                    Select Case qtr.SelectedCube.ServerType
                                        Case OlapServerType.Microsoft_SQL_Server_2000_Analysis_Service
                                            AggAllRow += "'" & "|"
                                            AggAllRow += "Sum(Generate(SET_|,{" & "DIMENSION_|" & ".CurrentMember}))"
                                            AggAllRow += "'" & "|"

                                            AggAllRow = Replace(AggAllRow, "DIMENSION_|", rowDims(ii))
                                            AggAllRow = Replace(AggAllRow, "SET_|", sumRowSetName)
                                        Case OlapServerType.Microsoft_SQL_Server_Analysis_Service
                                            AggAllRow += "'" & "|"
                                            AggAllRow += "Aggregate(Extract(SET_|,DIMENSION_|))"
                                            AggAllRow += "'" & "|"

                                            AggAllRow = Replace(AggAllRow, "DIMENSION_|", rowDims(ii))
                                            AggAllRow = Replace(AggAllRow, "SET_|", sumRowSetName)
                                    End Select
                                    additionalWithClause += "MEMBER" & "|" & sumAllRowString & "|" & "AS" & "|" & AggAllRow
                                End If
                            Next
                        End If

                        ' The row set definition goes into mdxWith ahead of the column set added
                        ' below.
                        If mdxRowSetWith <> "" Then mdxWith += mdxRowSetWith

                        If rowSetFriendly.Count > 0 Then
                            mdxAxis1 = ""
                            If qtr.IsNonEmptyDefinedOnRow Then mdxAxis1 += "NON EMPTY" & "|"
                            ' Union with the named row set first places the totals row after all
                            ' original rows.
                            mdxAxis1 += "Union" & "(" & sumRowSetName & ","
                            Select Case rowSetFriendly.Count
                                Case 1
                                    mdxAxis1 += "{" & rowSetFriendly(0) & "}"
                                Case 2
                                    mdxAxis1 += "CrossJoin" & "("
                                    mdxAxis1 += "{" & rowSetFriendly(0) & "}"
                                    mdxAxis1 += "," & "{" & rowSetFriendly(1) & "}"
                                    mdxAxis1 += ")"

                                Case Is > 2
                                    Dim lastOneString As String = ""
                                    Dim lastOneIndex As Integer = 0
                                    lastOneString += "CrossJoin" & "("
                                    lastOneString += "{" & rowSetFriendly(0) & "}"
                                    lastOneString += "," & "{" & rowSetFriendly(1) & "}"
                                    lastOneString += ")"

                                    lastOneIndex = rowSetFriendly.Count - 3
                                    If lastOneIndex >= 0 Then
                                        For ii As Integer = 2 To rowSetFriendly.Count - 1
                                            mdxAxis1 += "CrossJoin" & "("
                                        Next
                                        mdxAxis1 += lastOneString
                                        For ii As Integer = 2 To rowSetFriendly.Count - 1
                                            mdxAxis1 += "," & "{" & rowSetFriendly(ii) & "}"
                                            mdxAxis1 += ")"
                                        Next
                                    End If
                            End Select
                            mdxAxis1 += ")" & "|"

                            If rowHeaderSet <> "" Then
                                mdxAxis1 += "DIMENSION PROPERTIES" & "|"
                                mdxAxis1 += rowHeaderSet & "|"
                            End If
                        End If
                    End If
                    If columnSet <> "" Then
                        Dim columnDims As New CPStrings
                        Dim sumAllColumnString As String = ""
                        Dim sumColumnSetName As String = ""
                        Dim columnSetFriendly As New CPStrings
                        Dim mdxColumnSetWith As String = ""

                        ' Column hierarchies are extracted with True, the same as in the column
                        ' case.
                        qtr.ExtractColumnDimensions(columnDims, True)
                        If Not columnDims Is Nothing AndAlso columnDims.Count > 0 Then
                            sumColumnSetName += "CubePlayerΣColumnSet"
                            sumColumnSetName = GetSetUniqueName(sumColumnSetName, qtr)
                            If sumColumnSetName = "" Then
                                GoTo exitVB
                            End If

                            mdxColumnSetWith += "SET" & "|"
                            mdxColumnSetWith += sumColumnSetName & "|"
                            mdxColumnSetWith += "AS" & "|"
                            mdxColumnSetWith += "'" & "|"
                            mdxColumnSetWith += columnSet & "|"
                            mdxColumnSetWith += "'" & "|"

                            For ii As Integer = 0 To columnDims.Count - 1
                                sumAllColumnString = ""
                                ' Only the settings hierarchy gets a sum member here, and only if
                                ' it appears on the columns. Every other hierarchy gets a Total
                                ' member.
                                If hr.UniqueName.Equals(columnDims(ii)) Then
                                    ' Builds one sum member for the column hierarchy from the
                                    ' stored settings, not one per measure.
                                    sumAllColumnString = GetSumMemberUniqueName(columnDims(ii), measureSumAllMemberUniqueName, SUMA_STRING, qtr)
                                    If sumAllColumnString = "" Then
                                        GoTo exitVB
                                    End If
                                    columnSetFriendly.Add(sumAllColumnString)

                                    Dim AggAllColumn As String = ""
                                    AggAllColumn += "'" & "|"
                                    AggAllColumn += "Sum(Generate(SET_|,{" & "MEASURE_|" & "}))"
                                    AggAllColumn += "'" & "|"
                                    ' Sums the single stored measure, not each query measure.
                                    AggAllColumn = Replace(AggAllColumn, "MEASURE_|", measureUniqueName)
                                    AggAllColumn = Replace(AggAllColumn, "SET_|", sumColumnSetName)

                                    ' The member definition follows the same
                                    ' MEMBER|name|AS|expression layout as the other members.
                                    additionalWithClause += "MEMBER" & "|" & sumAllColumnString & "|" & "AS" & "|" & AggAllColumn
                                    If qtr.SelectedCube.ServerType = OlapServerType.Microsoft_SQL_Server_Analysis_Service Then
                                        Dim qmes As QueryMeasure = Nothing
                                        ' The format string is looked up by the stored measure
                                        ' name. When no matching measure exists, no FORMAT_STRING
                                        ' is added.
                                        qmes = qtr.QueryMeasures.Item(measureUniqueName)
                                        If Not qmes Is Nothing AndAlso Not qmes.FormatString = "" Then
                                            additionalWithClause += ",FORMAT_STRING= '" & qmes.FormatString & "'"
                                        End If
                                    End If
                                Else
                                    ' Every other column hierarchy is handled as in the column
                                    ' case, with a Total member and a server-specific aggregate.
                                    sumAllColumnString = GetMemberUniqueName(columnDims(ii), "Total", qtr)
                                    If sumAllColumnString = "" Then
                                        GoTo exitVB
                                    End If
                                    columnSetFriendly.Add(sumAllColumnString)

                                    Dim AggAllColumn As String = ""
                                    Select Case qtr.SelectedCube.ServerType
                                        Case OlapServerType.Microsoft_SQL_Server_2000_Analysis_Service
                                            AggAllColumn += "'" & "|"
                                            AggAllColumn += "Sum(Generate(SET_|,{" & "DIMENSION_|" & ".CurrentMember}))"
                                            AggAllColumn += "'" & "|"

                                            AggAllColumn = Replace(AggAllColumn, "DIMENSION_|", columnDims(ii))
                                            AggAllColumn = Replace(AggAllColumn, "SET_|", sumColumnSetName)
                                        Case OlapServerType.Microsoft_SQL_Server_Analysis_Service
                                            AggAllColumn += "'" & "|"
                                            AggAllColumn += "Aggregate(Extract(SET_|,DIMENSION_|))"
                                            AggAllColumn += "'" & "|"

                                            AggAllColumn = Replace(AggAllColumn, "DIMENSION_|", columnDims(ii))
                                            AggAllColumn = Replace(AggAllColumn, "SET_|", sumColumnSetName)
                                    End Select
                                    additionalWithClause += "MEMBER" & "|" & sumAllColumnString & "|" & "AS" & "|" & AggAllColumn
                                End If
                            Next
                        End If

                        If mdxColumnSetWith <> "" Then mdxWith += mdxColumnSetWith

                        ' Uses the same Union and CrossJoin layout as the column case, with the
                        ' named column set first.
                        If columnSetFriendly.Count > 0 Then
                            mdxAxis0 = ""

                            If qtr.IsNonEmptyDefinedOnColumn Then mdxAxis0 += "NON EMPTY" & "|"
                            mdxAxis0 += "Union" & "(" & sumColumnSetName & ","
                            Select Case columnSetFriendly.Count
                                Case 1
                                    mdxAxis0 += "{" & columnSetFriendly(0) & "}"
                                Case 2
                                    mdxAxis0 += "CrossJoin" & "("
                                    mdxAxis0 += "{" & columnSetFriendly(0) & "}"
                                    mdxAxis0 += "," & "{" & columnSetFriendly(1) & "}"
                                    mdxAxis0 += ")"

                                Case Is > 2
                                    Dim lastOneString As String = ""
                                    Dim lastOneIndex As Integer = 0
                                    lastOneString += "CrossJoin" & "("
                                    lastOneString += "{" & columnSetFriendly(0) & "}"
                                    lastOneString += "," & "{" & columnSetFriendly(1) & "}"
                                    lastOneString += ")"

                                    lastOneIndex = columnSetFriendly.Count - 3
                                    If lastOneIndex >= 0 Then
                                        For ii As Integer = 2 To columnSetFriendly.Count - 1
                                            mdxAxis0 += "CrossJoin" & "("
                                        Next
                                        mdxAxis0 += lastOneString
                                        For ii As Integer = 2 To columnSetFriendly.Count - 1
                                            mdxAxis0 += "," & "{" & columnSetFriendly(ii) & "}"
                                            mdxAxis0 += ")"
                                        Next
                                    End If
                            End Select

                            mdxAxis0 += ")" & "|"

                            If headerSet <> "" Then
                                mdxAxis0 += "DIMENSION PROPERTIES" & "|"
                                mdxAxis0 += headerSet & "|"
                            End If
                        End If
                    End If
            End Select

            ' Axis 0 is required: MDX does not allow axis 1 without axis 0.
            If mdxAxis0 = "" Then
                GoTo exitVB
            End If

            ' Starts empty, so each block below can tell whether the WITH keyword has already been
            ' written.
            Dim mdxRet As String = ""
            ' WITH is written once. The order is the existing definitions, then the named sets,
            ' then the members that reference those sets.
            If Not qtr.WithClause = "" Then mdxRet += "WITH" & "|" & qtr.WithClause & "|"
            If Not mdxWith = "" Then
                ' With no original WITH clause but one named set, mdxRet becomes "WITH|" followed
                ' by the set text.
                If mdxRet = "" Then mdxRet += "WITH|"
                mdxRet += mdxWith & "|"
            End If
            If Not additionalWithClause = "" Then
                If mdxRet = "" Then mdxRet += "WITH|"
                mdxRet += additionalWithClause & "|"
            End If
            If Not mdxSumAll = "" Then
                If mdxRet = "" Then mdxRet += "WITH|"
                mdxRet += mdxSumAll & "|"
            End If
            If mdxRet <> "" Then
                ' Only the WITH part goes through GetWithMdx. The SELECT part is added afterwards.
                mdxRet = GetWithMdx(mdxRet)
            End If
            ' SELECT is appended after GetWithMdx. When no WITH part exists, the query starts with
            ' SELECT.
            mdxRet += "SELECT" & "|"
            mdxRet += mdxAxis0 & "|"
            mdxRet += "ON AXIS(0)" & "|"
            ' The row axis is optional and is joined after axis 0 with a comma.
            If Not mdxAxis1 = "" Then
                mdxRet += ",|" & mdxAxis1 & "|"
                mdxRet += "ON AXIS(1)" & "|"
            End If
            ' The FROM target is the cube name from qtr, so the totals query runs against the same
            ' cube as the original.
            mdxRet += "FROM" & "|" & qtr.CubeName & "|"

            ' The original WHERE slicer is kept so that the totals use the same filter as the
            ' original query.
            If Not qtr.WhereClause = "" Then
                mdxRet += "WHERE" & "|" & qtr.WhereClause
            End If

            ' CELL PROPERTIES is appended after optimization and separated by line breaks instead
            ' of "|".
            mdxRet = CommonRoutines.OptimizeMdxCommand(mdxRet)

            If Not qtr.CellPropertiesClause = "" Then
                ' Two line breaks separate CELL PROPERTIES from the optimized command text.
                mdxRet += vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & qtr.CellPropertiesClause
            End If

            ' The previous history entry is always dropped. When mvarQueryHistories is Nothing, no
            ' new entry replaces it.
            If Not mvarQueryInternalBase Is Nothing Then
                mvarQueryInternalBase = Nothing
            End If

            If Not mvarQueryHistories Is Nothing Then
                ' The new entry is attached to the parent of mvarQueryHistories and marked as a
                ' measure sum-all calculation.
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.InternalDrillTypeMeasureSumAllCalculation)
                ' Strips the measure to a short name. For example, "[Measures].[Sales Amount]"
                ' becomes "Sales Amount". Dots and brackets inside the name are removed as well.
                mvarQueryInternalBase.ShortName = Replace(measureUniqueName, "[Measures]", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")

                ' The full unique name is kept as ItemUniqueName. FriendlyName puts the short name
                ' in parentheses after the localized caption, for example caption(Sales Amount).
                mvarQueryInternalBase.ItemUniqueName = measureUniqueName
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_SUM_CALCULATIONS_ALL & "(" & mvarQueryInternalBase.ShortName & ")"

            End If
            ' The early returns and the GoTo paths never reach the history code, so they leave
            ' mvarQueryInternalBase unchanged.
            Return mdxRet
        Catch ex As Exception
            ' The Catch also covers exceptions thrown by the name helpers, GetWithMdx and
            ' OptimizeMdxCommand, so a failure in any of them falls back to the original query.
            Return mdx
        End Try

' Reached only through GoTo, when a set or member name could not be built or axis 0 is empty.
exitVB:
        Return Nothing
    End Function

End Class
End Namespace
