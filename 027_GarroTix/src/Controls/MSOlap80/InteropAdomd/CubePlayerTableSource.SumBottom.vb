' Rewrites the MDX of a cube table so that total rows are added at the bottom of the row axis,
' taking the operation to apply from the query result's operations list. OnSumBottom_Only parses
' one "||||" record and reads the column and row axis texts from the query's axis objects.
' Depending on the recorded axis, it defines Total members for row hierarchies, and in the row
' case one sum member per query measure on the hierarchy the operation names. The rows are wrapped
' in a named SET, unioned with a crossjoin of the new members, and joined with "|" separators into
' WITH, SELECT, FROM and WHERE parts before GetWithMdx and OptimizeMdxCommand run. The set name is
' kept in CProwSetCreatedName and CProwSetCreated across calls, so a later call reuses it instead
' of defining it again.
Imports System.Data.OleDb
Imports GarroTix.Strings
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryContextBase
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Utils.Common

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle

        'CUBES TABLES SUM QUERIES
        Public Function OnSumBottom_Only(ByVal sender As Object, ByVal e As System.EventArgs, ByVal qtr As QueryTableResult, ByVal mdx As String) As String
            ' Any exception raised while building the query is swallowed, and the caller gets the
            ' original mdx back unchanged.
            Try
                ' Holds the item string from the record. It is later reused to build the history
                ' entry's names, so it must keep the parsed text until then.
                Dim OperationItemString As String = ""
                ' Only appended to the WITH part when non-empty. Nothing in this method assigns
                ' it, so it stays empty here.
                Dim SumMdxExpression As String = ""
                ' Starts empty so the guard below can tell a missing field from a parsed one.
                Dim OperationItemUniqueNamRow As String = ""
                Dim OperationItemHeiracy As Heirarchy = Nothing
                ' Minus one marks the orientation as not yet parsed. The guard before the axis
                ' texts are read checks it.
                Dim OperationItemAxisOrientation As TableAxisIndexEnum = -1
                ' With no explicit result, the control's current query result is used.
                If qtr Is Nothing Then qtr = Me.QueryTableResult
                If qtr.TableOperationsList Is Nothing Then Return mdx
                If qtr.TableOperationsList.Count < 1 Then Return mdx
                ' The entry at position IndexKK of the operations list is the operation this
                ' method applies.
                Dim tt As String = qtr.TableOperationsList.Item(IndexKK)
                ' An entry is a "||||"-separated record. Fields 1 to 4 hold the item string, the
                ' row unique name, the hierarchy text and the axis name. Field 0 is not read.
                Dim pts() As String = Split(tt, "||||")
                ' Split returns at least one element, so this block runs for any record text,
                ' including an empty one.
                If pts.Length > 0 Then
                    OperationItemString = pts(1)
                    OperationItemUniqueNamRow = pts(2)
                    ' The hierarchy is resolved through the selected cube from its text form. If
                    ' that lookup yields Nothing, the guard below returns the original mdx.
                    OperationItemHeiracy = qtr.SelectedCube.GetHeirarchyFromString(pts(3))
                    ' Column is the default, so an unrecognised axis name is treated as the column
                    ' case.
                    OperationItemAxisOrientation = TableAxisIndexEnum.AxisIndexColumn
                    ' The names are compared as exact strings against the enum member names, so
                    ' they must match the text the record was written with.
                    If pts(4) = "AxisIndexColumn" Then
                        OperationItemAxisOrientation = TableAxisIndexEnum.AxisIndexColumn
                    ElseIf pts(4) = "AxisIndexRow" Then
                        OperationItemAxisOrientation = TableAxisIndexEnum.AxisIndexRow
                    ElseIf pts(4) = "AxisIndexFilter" Then
                        OperationItemAxisOrientation = TableAxisIndexEnum.AxisIndexFilter
                    End If
                End If
                ' If any part of the parsed operation is missing, the original query is kept.
                If OperationItemHeiracy Is Nothing Then Return mdx
                ' An empty item string would leave the history entry's names empty, so the query
                ' is not rebuilt.
                If OperationItemString = "" Then Return mdx
                If OperationItemUniqueNamRow = "" Then Return mdx
                If OperationItemAxisOrientation = -1 Then Return mdx
                ' The two column variables are used together: strColumnString is the set text and
                ' strColumn is its property list.
                Dim strColumnString As String = ""
                Dim strColumn As String = ""
                Dim strRowString As String = ""
                ' strRowString and strRow play the same roles for the row axis.
                Dim strRow As String = ""
                ' Axis 0 is columns and axis 1 is rows. The set text and the property list are
                ' kept apart so DIMENSION PROPERTIES can be re-appended after the set is
                ' rewritten.
                If qtr.QueryAxisObjects.Count > 0 Then
                    ' With no axis objects, both column strings stay empty, and the method later
                    ' returns mdx unchanged.
                    strColumnString = qtr.QueryAxisObjects(0).NoDimensionPropertiesString
                    ' strColumn starts empty, so after this line it equals the property string of
                    ' axis 0.
                    strColumn = strColumn & qtr.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If

                If qtr.QueryAxisObjects.Count > 1 Then
                    strRowString = qtr.QueryAxisObjects(1).NoDimensionPropertiesString
                    ' When there is no second axis, both row strings stay empty. Only the column
                    ' axis is then rebuilt, with no totals.
                    strRow = strRow & qtr.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If
                ' strSetRow becomes the final row-axis text, and strSetRowExpresion the final
                ' column-axis text.
                Dim strSetRow As String = ""
                Dim strSetRowExpresion As String = ""
                ' newMemberRow collects every MEMBER definition, and newSetRow the SET definition
                ' when one is emitted.
                Dim newMemberRow As String = ""
                Dim newSetRow As String = ""
                ' Set when an earlier call already defined the row set, so this query refers to it
                ' by name only.
                Dim PutOnce As Boolean = False
                ' Only the column and row orientations build anything. For the filter orientation,
                ' strSetRowExpresion stays empty and the check before the query is built returns
                ' mdx.
                Select Case OperationItemAxisOrientation
                    Case TableAxisIndexEnum.AxisIndexColumn
                        ' Without a row axis there is nothing to total, so this branch only
                        ' rebuilds the column axis further down.
                        If strRowString <> "" Then
                            Dim csetRow As New CPStrings
                            Dim newCRowSetUn As String = ""
                            Dim newCRowSetExpr As String = ""
                            Dim addMembersRow As New CPStrings
                            Dim RowExpress As String = ""
                            Dim cFilterSet As New CPStrings
                            ' CPRowQueryHierarchies supplies the hierarchies placed on rows. Their
                            ' order fixes the order of the total members in the crossjoin.
                            For Each pthc As Heirarchy In qtr.CPRowQueryHierarchies
                                ' The measures hierarchy gets no Total member in the column case.
                                ' Every other row hierarchy gets one.
                                If pthc.DimensionType <> Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.Measure Then
                                    csetRow.Add(pthc.UniqueName)
                                End If
                            Next
                            ' If every row hierarchy is the measures hierarchy, csetRow is empty
                            ' and no members are built. strSetRow then stays empty, and the rows
                            ' are written back unchanged in the SELECT part.
                            If csetRow IsNot Nothing AndAlso csetRow.Count > 0 Then
                                ' Reusing the name means no SET clause is emitted in this query.
                                ' PutOnce records this so the union starts from the row expression
                                ' itself.
                                If CProwSetCreated Then
                                    ' CProwSetCreatedName is a member of the class, so the name
                                    ' chosen by an earlier call is reused here.
                                    newCRowSetUn = CProwSetCreatedName
                                    newCRowSetExpr = ""
                                    PutOnce = True
                                Else
                                    ' This is the base name handed to GetSetUniqueName, which
                                    ' returns the name actually used.
                                    newCRowSetUn = newCRowSetUn & "CubePlayerΣRowSet"
                                    ' An empty name from GetSetUniqueName aborts and returns mdx.
                                    newCRowSetUn = GetSetUniqueName(newCRowSetUn, qtr)
                                    If newCRowSetUn = "" Then Return mdx
                                    ' The name is stored at once. CProwSetCreated is only set near
                                    ' the end, after the query text is assembled, so an early
                                    ' return or exception leaves the flag false.
                                    CProwSetCreatedName = newCRowSetUn
                                    ' Pieces are joined with "|" as separators. The single quotes
                                    ' wrap the row set expression, giving SET name AS ' rows '.
                                    newCRowSetExpr = newCRowSetExpr + "SET|"
                                    newCRowSetExpr = newCRowSetExpr + newCRowSetUn + "|"
                                    newCRowSetExpr = newCRowSetExpr + "AS|"
                                    newCRowSetExpr = newCRowSetExpr + "'|"
                                    newCRowSetExpr = newCRowSetExpr + strRowString + "|"
                                    newCRowSetExpr = newCRowSetExpr + "'|"
                                End If


                                '------------------------------------------------------------------------------
                                For j As Integer = 0 To csetRow.Count - 1
                                    Dim newMemberRowUn As String = ""
                                    ' An empty name from GetMemberUniqueName_Only aborts the whole
                                    ' rewrite and returns mdx.
                                    newMemberRowUn = GetMemberUniqueName_Only(csetRow.Item(j), "Total", qtr)
                                    If newMemberRowUn = "" Then Return mdx
                                    ' addMembersRow keeps the names in the same order as csetRow.
                                    ' The crossjoin below relies on that order.
                                    addMembersRow.Add(newMemberRowUn)
                                    Dim newMRowExpr As String = ""
                                    ' Server 2000 sums the set through Generate over the
                                    ' hierarchy's current member. Server 2005 uses Aggregate on
                                    ' the set directly.
                                    Select Case qtr.SelectedCube.ServerType
                                        Case OlapServerType.OlapServerType_Server2000
                                            newMRowExpr = newMRowExpr + "'|"
                                            ' The template uses the placeholders SET_| and
                                            ' DIMENSION_|, which are filled in by the Replace
                                            ' calls that follow.
                                            newMRowExpr = newMRowExpr + "Sum(Generate(SET_|,{DIMENSION_|.CurrentMember}))"
                                            newMRowExpr = newMRowExpr + "'|"
                                            ' Trace: with hierarchy [Product] and set name S, the
                                            ' text becomes
                                            ' '|Sum(Generate(S,{[Product].CurrentMember}))'|. The
                                            ' pipes split the quotes onto their own pieces.
                                            newMRowExpr = Replace(newMRowExpr, "DIMENSION_|", csetRow.Item(j))
                                            newMRowExpr = Replace(newMRowExpr, "SET_|", newCRowSetUn)
                                        Case OlapServerType.OlapServerType_Server2005
                                            newMRowExpr = newMRowExpr + "'|"
                                            ' Only SET_| occurs in this template, so the set name
                                            ' is the only value substituted.
                                            newMRowExpr = newMRowExpr + "Aggregate(SET_|)"
                                            newMRowExpr = newMRowExpr + "'|"
                                            newMRowExpr = Replace(newMRowExpr, "DIMENSION_|", csetRow.Item(j))
                                            newMRowExpr = Replace(newMRowExpr, "SET_|", newCRowSetUn)

                                    End Select
                                    ' Definitions accumulate in one string. Each ends with the "|"
                                    ' that closes its quoted expression.
                                    newMemberRow = newMemberRow & "MEMBER|" & newMemberRowUn & "|" & "AS|" & newMRowExpr
                                Next

                            End If
                            ' When the set is reused, newCRowSetExpr is empty and no SET clause is
                            ' added.
                            If newCRowSetExpr <> "" Then
                                '------------------------------------------------------------------------------
                                newSetRow = newSetRow + newCRowSetExpr
                            End If
                            ' Built only when at least one total member was created. Otherwise
                            ' strSetRow stays empty and the original rows are used.
                            If addMembersRow.Count > 0 Then
                                strSetRow = ""
                                ' NON EMPTY is re-emitted from the query's own flag, because the
                                ' row text used here comes from the axis object.
                                If qtr.IsNonEmptyDefinedOnRow Then
                                    strSetRow = strSetRow & "NON EMPTY|"
                                End If
                                ' The union keeps the original rows first, so the total rows land
                                ' at the bottom of the row axis.
                                If PutOnce AndAlso strRowString <> "" Then
                                    strSetRow = strSetRow + "Union(" + strRowString + ","
                                Else
                                    ' Without reuse, the union starts from the new set name. This
                                    ' set is defined in the same WITH clause.
                                    strSetRow = strSetRow + "Union(" + newCRowSetUn + ","
                                End If
                                ' The total members are crossjoined into total tuples appended by
                                ' the union. With members A, B, C the result is
                                ' CrossJoin(CrossJoin({A},{B}),{C}).
                                Select Case addMembersRow.Count
                                    ' One member: the result is Union(S,{T1}).
                                    Case 1
                                        strSetRow = strSetRow & "{"
                                        strSetRow = strSetRow & addMembersRow.Item(0)
                                        strSetRow = strSetRow & "}"
                                    ' Two members: the result is Union(S,CrossJoin({T1},{T2})).
                                    Case 2
                                        strSetRow = strSetRow & "CrossJoin"
                                        strSetRow = strSetRow & "("
                                        strSetRow = strSetRow & "{"
                                        strSetRow = strSetRow & addMembersRow.Item(0)
                                        strSetRow = strSetRow & "}"
                                        strSetRow = strSetRow & ","
                                        strSetRow = strSetRow & "{"
                                        strSetRow = strSetRow & addMembersRow.Item(1)
                                        strSetRow = strSetRow & "}"
                                        strSetRow = strSetRow & ")"
                                    ' Trace for four members A, B, C, D: two CrossJoin( prefixes
                                    ' are written, then CrossJoin({A},{B}), then ,{C}) and ,{D}).
                                    ' This yields
                                    ' CrossJoin(CrossJoin(CrossJoin({A},{B}),{C}),{D}).
                                    Case Is > 2
                                        Dim tmpExpr11 As String = ""
                                        tmpExpr11 = tmpExpr11 & "CrossJoin"
                                        tmpExpr11 = tmpExpr11 & "("
                                        tmpExpr11 = tmpExpr11 & "{"
                                        tmpExpr11 = tmpExpr11 & addMembersRow.Item(0)
                                        tmpExpr11 = tmpExpr11 & "}"
                                        tmpExpr11 = tmpExpr11 & ","
                                        tmpExpr11 = tmpExpr11 & "{"
                                        tmpExpr11 = tmpExpr11 & addMembersRow.Item(1)
                                        tmpExpr11 = tmpExpr11 & "}"
                                        tmpExpr11 = tmpExpr11 & ")"
                                        ' One "CrossJoin(" is opened per member past the second.
                                        ' Each is closed after that member is appended, nesting to
                                        ' the left.
                                        Dim fg As Integer = addMembersRow.Count - 3
                                        If fg >= 0 Then
                                            For d As Integer = 2 To addMembersRow.Count - 1
                                                strSetRow = strSetRow & "CrossJoin"
                                                strSetRow = strSetRow & "("
                                            Next
                                            ' The innermost pair, built in tmpExpr11, sits after
                                            ' all the opening prefixes.
                                            strSetRow = strSetRow & tmpExpr11
                                            For d As Integer = 2 To addMembersRow.Count - 1
                                                strSetRow = strSetRow & ","
                                                strSetRow = strSetRow & "{"
                                                strSetRow = strSetRow & addMembersRow.Item(d)
                                                strSetRow = strSetRow & "}"
                                                strSetRow = strSetRow & ")"
                                            Next
                                        End If
                                End Select
                                ' Closes the Union opened above.
                                strSetRow = strSetRow & ")|"
                                ' The row properties are re-appended after the rewritten set,
                                ' which keeps them on the row axis.
                                If strRow <> "" Then
                                    strSetRow = strSetRow + "DIMENSION PROPERTIES|"
                                    strSetRow = strSetRow + strRow + "|"
                                End If
                            End If
                        End If
                        ' The column axis is rebuilt unchanged, apart from re-adding NON EMPTY and
                        ' its properties.
                        If strColumnString <> "" Then
                            strSetRowExpresion = ""
                            If qtr.IsNonEmptyDefinedOnColumn Then
                                strSetRowExpresion = strSetRowExpresion & "NON EMPTY|"
                            End If
                            ' The column set text is written as read from axis 0. Only the row
                            ' axis is changed by this operation.
                            strSetRowExpresion = strSetRowExpresion + strColumnString + "|"
                            If strColumn <> "" Then
                                strSetRowExpresion = strSetRowExpresion + "DIMENSION PROPERTIES|"
                                strSetRowExpresion = strSetRowExpresion + strColumn + "|"
                            End If
                        End If
                    ' Row case: totals are built for every row hierarchy. The hierarchy named by
                    ' the operation gets per-measure sums instead of a Total.
                    Case TableAxisIndexEnum.AxisIndexRow
                        If strRowString <> "" Then
                            Dim csetRow As New CPStrings
                            Dim newCRowSetUn As String = ""
                            Dim newCRowSetExpr As String = ""
                            Dim addMembersRow As New CPStrings
                            Dim RowExpress As String = ""
                            Dim cFilterSet As New CPStrings
                            ' In the row case every row hierarchy is included, the measures
                            ' hierarchy as well.
                            For Each pthc As Heirarchy In qtr.CPRowQueryHierarchies
                                csetRow.Add(pthc.UniqueName)
                            Next
                            Dim sumXPressRow As String = ""
                            ' Passed as the second argument of Extract in each per-measure Sum, so
                            ' the sum runs over the row set reduced to those hierarchies.
                            sumXPressRow = qtr.ExtractColumnExtractExpression(True)
                            If csetRow IsNot Nothing AndAlso csetRow.Count > 0 Then
                                ' Same reuse rule as the column case: a stored set name suppresses
                                ' the SET clause and sets PutOnce.
                                If CProwSetCreated Then
                                    newCRowSetUn = CProwSetCreatedName
                                    newCRowSetExpr = ""
                                    PutOnce = True
                                Else
                                    newCRowSetUn = newCRowSetUn & "CubePlayerΣRowSet"
                                    newCRowSetUn = GetSetUniqueName(newCRowSetUn, qtr)
                                    ' An empty name aborts and returns mdx, before any members are
                                    ' built.
                                    If newCRowSetUn = "" Then Return mdx
                                    CProwSetCreatedName = newCRowSetUn
                                    newCRowSetExpr = newCRowSetExpr + "SET|"
                                    newCRowSetExpr = newCRowSetExpr + newCRowSetUn + "|"
                                    newCRowSetExpr = newCRowSetExpr + "AS|"
                                    newCRowSetExpr = newCRowSetExpr + "'|"
                                    newCRowSetExpr = newCRowSetExpr + strRowString + "|"
                                    newCRowSetExpr = newCRowSetExpr + "'|"
                                End If
                                '------------------------------------------------------------------------------
                                For i As Integer = 0 To csetRow.Count - 1
                                    Dim newMemberRowUn As String = ""
                                    ' Reused as scratch for each generated member name. The parsed
                                    ' value is no longer needed after the checks above.
                                    OperationItemUniqueNamRow = ""
                                    ' The hierarchy named by the operation gets one sum member per
                                    ' query measure. Every other hierarchy gets a single Total
                                    ' member.
                                    If OperationItemHeiracy.UniqueName.Equals(csetRow.Item(i)) Then
                                        For Each ms As QueryMeasure In qtr.QueryMeasures
                                            OperationItemUniqueNamRow = ""
                                            ' Each sum member is named from the hierarchy, the
                                            ' measure caption and SUMA_STRING. An empty name
                                            ' aborts the rewrite.
                                            OperationItemUniqueNamRow = GetSumMemberUniqueName_Only(csetRow.Item(i), ms.MeasureCaption, SUMA_STRING, qtr)
                                            If OperationItemUniqueNamRow = "" Then Return mdx
                                            Dim tmpFormat As String = ""
                                            tmpFormat = tmpFormat + "'|"
                                            ' Each member sums its own measure over the extracted
                                            ' row tuples, e.g. Sum(Extract(rowset, ...),
                                            ' [Measures].[Sales]).
                                            tmpFormat = tmpFormat + "Sum(Extract(SET_|, " + sumXPressRow + "), MEASURE_|)"
                                            tmpFormat = tmpFormat + "'|"
                                            ' The expression uses the measure's name, while the
                                            ' member name above uses its caption.
                                            tmpFormat = Replace(tmpFormat, "MEASURE_|", ms.MeasureName)
                                            ' The sum runs over the row set, whether it is newly
                                            ' defined or reused.
                                            tmpFormat = Replace(tmpFormat, "SET_|", newCRowSetUn)
                                            newMemberRow = newMemberRow & "MEMBER|" & OperationItemUniqueNamRow & "|" & "AS|" & tmpFormat
                                            ' FORMAT_STRING is only added for Server 2005, and
                                            ' only when the measure has one.
                                            If qtr.SelectedCube.ServerType = OlapServerType.OlapServerType_Server2005 Then
                                                If ms.FormatString <> "" Then
                                                    ' The format is attached right after the closing
                                                    ' quote of this member's expression, before the next
                                                    ' definition is appended.
                                                    newMemberRow = newMemberRow & ",FORMAT_STRING= '" & ms.FormatString & "'"
                                                End If
                                            End If
                                            ' The names are comma-joined into one entry, so this
                                            ' hierarchy's slot becomes {S1,S2,...}. With two
                                            ' measures the crossjoin yields two total rows.
                                            If newMemberRowUn <> "" Then
                                                newMemberRowUn = newMemberRowUn & ","
                                            End If
                                            newMemberRowUn = newMemberRowUn & OperationItemUniqueNamRow
                                        Next
                                        ' All sum names for this hierarchy form a single entry. If
                                        ' qtr.QueryMeasures is empty, no sum member is defined and
                                        ' an empty entry is added.
                                        addMembersRow.Add(newMemberRowUn)
                                    Else
                                        ' Same Total member construction as in the column case.
                                        newMemberRowUn = GetMemberUniqueName_Only(csetRow.Item(i), "Total", qtr)
                                        If newMemberRowUn = "" Then Return mdx
                                        addMembersRow.Add(newMemberRowUn)
                                        Dim newMRowExpr As String = ""
                                        Select Case qtr.SelectedCube.ServerType
                                            Case OlapServerType.OlapServerType_Server2000
                                                newMRowExpr = newMRowExpr + "'|"
                                                newMRowExpr = newMRowExpr + "Sum(Generate(SET_|,{DIMENSION_|.CurrentMember}))"
                                                newMRowExpr = newMRowExpr + "'|"
                                                ' Same trace as the column case: hierarchy H and set
                                                ' S give '|Sum(Generate(S,{H.CurrentMember}))'|.
                                                newMRowExpr = Replace(newMRowExpr, "DIMENSION_|", csetRow.Item(i))
                                                newMRowExpr = Replace(newMRowExpr, "SET_|", newCRowSetUn)
                                            Case OlapServerType.OlapServerType_Server2005
                                                newMRowExpr = newMRowExpr + "'|"
                                                newMRowExpr = newMRowExpr + "Aggregate(SET_|)"
                                                newMRowExpr = newMRowExpr + "'|"
                                                newMRowExpr = Replace(newMRowExpr, "DIMENSION_|", csetRow.Item(i))
                                                newMRowExpr = Replace(newMRowExpr, "SET_|", newCRowSetUn)
                                        End Select
                                        newMemberRow = newMemberRow & "MEMBER|" & newMemberRowUn & "|" & "AS|" & newMRowExpr
                                    End If

                                Next
                            End If
                            ' A SET clause is added only when this call defined the set itself.
                            If newCRowSetExpr <> "" Then
                                '------------------------------------------------------------------------------
                                newSetRow = newSetRow + newCRowSetExpr
                            End If
                            ' Every pass of the loop above adds one entry, so this holds whenever
                            ' the row set name was obtained.
                            If addMembersRow.Count > 0 Then
                                strSetRow = ""
                                If qtr.IsNonEmptyDefinedOnRow Then
                                    strSetRow = strSetRow & "NON EMPTY|"
                                End If
                                ' As in the column case, a reused set name switches the union to
                                ' the raw row expression.
                                If PutOnce AndAlso strRowString <> "" Then
                                    strSetRow = strSetRow + "Union(" + strRowString + ","
                                Else
                                    ' Union(S, …) keeps the original row tuples before the total
                                    ' tuples.
                                    strSetRow = strSetRow + "Union(" + newCRowSetUn + ","
                                End If

                                ' Same left-nested CrossJoin layout as the column case. A
                                ' comma-joined sum entry becomes a multi-member braced set.
                                Select Case addMembersRow.Count
                                    Case 1
                                        strSetRow = strSetRow & "{"
                                        strSetRow = strSetRow & addMembersRow.Item(0)
                                        strSetRow = strSetRow & "}"
                                    Case 2
                                        strSetRow = strSetRow & "CrossJoin"
                                        strSetRow = strSetRow & "("
                                        strSetRow = strSetRow & "{"
                                        strSetRow = strSetRow & addMembersRow.Item(0)
                                        strSetRow = strSetRow & "}"
                                        strSetRow = strSetRow & ","
                                        strSetRow = strSetRow & "{"
                                        strSetRow = strSetRow & addMembersRow.Item(1)
                                        strSetRow = strSetRow & "}"
                                        strSetRow = strSetRow & ")"
                                    Case Is > 2
                                        Dim tmpExpr11 As String = ""
                                        tmpExpr11 = tmpExpr11 & "CrossJoin"
                                        tmpExpr11 = tmpExpr11 & "("
                                        tmpExpr11 = tmpExpr11 & "{"
                                        tmpExpr11 = tmpExpr11 & addMembersRow.Item(0)
                                        tmpExpr11 = tmpExpr11 & "}"
                                        tmpExpr11 = tmpExpr11 & ","
                                        tmpExpr11 = tmpExpr11 & "{"
                                        tmpExpr11 = tmpExpr11 & addMembersRow.Item(1)
                                        tmpExpr11 = tmpExpr11 & "}"
                                        tmpExpr11 = tmpExpr11 & ")"
                                        Dim fg As Integer = addMembersRow.Count - 3
                                        If fg >= 0 Then
                                            For d As Integer = 2 To addMembersRow.Count - 1
                                                strSetRow = strSetRow & "CrossJoin"
                                                strSetRow = strSetRow & "("
                                            Next
                                            strSetRow = strSetRow & tmpExpr11
                                            For d As Integer = 2 To addMembersRow.Count - 1
                                                strSetRow = strSetRow & ","
                                                strSetRow = strSetRow & "{"
                                                strSetRow = strSetRow & addMembersRow.Item(d)
                                                strSetRow = strSetRow & "}"
                                                strSetRow = strSetRow & ")"
                                            Next
                                        End If
                                End Select

                                ' The closing parenthesis ends the Union. The pipe separates it
                                ' from what follows.
                                strSetRow = strSetRow & ")|"
                                If strRow <> "" Then
                                    strSetRow = strSetRow + "DIMENSION PROPERTIES|"
                                    strSetRow = strSetRow + strRow + "|"
                                End If
                            End If
                        End If
                        ' The column axis is rebuilt exactly as in the column case.
                        If strColumnString <> "" Then
                            strSetRowExpresion = ""
                            If qtr.IsNonEmptyDefinedOnColumn Then
                                strSetRowExpresion = strSetRowExpresion & "NON EMPTY|"
                            End If
                            strSetRowExpresion = strSetRowExpresion + strColumnString + "|"
                            If strColumn <> "" Then
                                strSetRowExpresion = strSetRowExpresion + "DIMENSION PROPERTIES|"
                                strSetRowExpresion = strSetRowExpresion + strColumn + "|"
                            End If
                        End If
                End Select
                ' Without a column axis no query is built, and the original is returned.
                If strSetRowExpresion = "" Then Return mdx
                ' The query is assembled as "|"-separated pieces. Only the CELL PROPERTIES clause,
                ' added later, uses real line breaks.
                Dim newMDX As String = ""
                ' The existing WITH definitions come first, then the new set, then the members
                ' that name it.
                If qtr.WithClause <> "" Then
                    ' Existing WITH definitions are kept ahead of the new ones, so the new members
                    ' can refer to sets or members they define.
                    newMDX = newMDX + "WITH|" + qtr.WithClause + "|"
                End If
                If newSetRow <> "" Then
                    ' WITH| is written only once, by whichever part comes first.
                    If newMDX = "" Then
                        newMDX = newMDX & "WITH|"
                    End If
                    newMDX = newMDX + newSetRow + "|"
                End If
                If newMemberRow <> "" Then
                    If newMDX = "" Then
                        newMDX = newMDX & "WITH|"
                    End If
                    newMDX = newMDX + newMemberRow + "|"
                End If

                If SumMdxExpression <> "" Then
                    If newMDX = "" Then
                        newMDX = newMDX & "WITH|"
                    End If
                    newMDX = newMDX + SumMdxExpression + "|"
                End If
                If newMDX <> "" Then
                    ' GetWithMdx is applied only when a WITH part exists.
                    newMDX = GetWithMdx(newMDX)
                End If
                newMDX = newMDX & "SELECT|"
                ' The column-axis text is always placed on AXIS(0).
                newMDX = newMDX + strSetRowExpresion + "|"
                ' The row axis carries the total rows when they were built. Otherwise the original
                ' rows are kept as they were.
                newMDX = newMDX + "ON AXIS(0)|"
                ' Totals were built, so the union replaces the row axis.
                If strSetRow <> "" Then
                    newMDX = newMDX & ",|"
                    newMDX = newMDX + strSetRow + "|"
                    newMDX = newMDX & "ON AXIS(1)|"
                ElseIf strRowString <> "" Then
                    newMDX = newMDX & ",|"
                    If qtr.IsNonEmptyDefinedOnRow Then
                        newMDX = newMDX & "NON EMPTY|"
                    End If
                    newMDX = newMDX + strRowString + "|"
                    If strRow <> "" Then
                        newMDX = newMDX + "DIMENSION PROPERTIES|"
                        newMDX = newMDX + strRow + "|"
                    End If
                    newMDX = newMDX & "ON AXIS(1)|"
                End If
                newMDX = newMDX & "FROM|"
                ' The cube name comes from the query result and is written unchanged.
                newMDX = newMDX + qtr.CubeName + "|"
                If qtr.WhereClause <> "" Then
                    ' WHERE is the last piece and gets no trailing separator.
                    newMDX = newMDX & "WHERE|" & qtr.WhereClause
                End If
                ' OptimizeMdxCommand runs before CELL PROPERTIES is appended. That clause is added
                ' afterwards with real line breaks instead of "|" separators.
                newMDX = OptimizeMdxCommand(newMDX)

                If qtr.CellPropertiesClause <> "" Then
                    ' Two line breaks separate the clause from the optimized text.
                    newMDX = newMDX + vbCrLf + vbCrLf + "CELL PROPERTIES" + vbCrLf + qtr.CellPropertiesClause
                End If


                ' Any previous history entry is dropped. A new one is created only when a history
                ' owner exists, otherwise the entry stays Nothing.
                If Not mvarQueryInternalBase Is Nothing Then
                    ' The old entry is released before any new one is made. When
                    ' mvarQueryHistories is Nothing, it stays Nothing.
                    mvarQueryInternalBase = Nothing
                End If
                If Not mvarQueryHistories Is Nothing Then
                    ' The entry is created with the owner's parent and is marked as a summation
                    ' drill.
                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.SUMATION_EMBDD)
                    ' Strips "[Measures]", dots and brackets. "[Measures].[Sales Amount]" becomes
                    ' "Sales Amount", and a dot inside a name is removed too.
                    mvarQueryInternalBase.ShortName = Replace(OperationItemString, "[Measures]", "")
                    mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
                    mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
                    mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
                    ' ItemUniqueName keeps the unmodified item string, while ShortName is the
                    ' stripped form.
                    mvarQueryInternalBase.ItemUniqueName = OperationItemString
                    ' Example: with item [Measures].[Sales Amount], FriendlyName is the localized
                    ' bottom-sum label followed by "(Sales Amount)".
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_SUM_CALCULATIONS_BOTTOM & "(" & mvarQueryInternalBase.ShortName & ")"
                End If
                ' The flag is set only when this call emitted a SET clause. Later calls then reuse
                ' CProwSetCreatedName instead of defining the set again.
                If newSetRow <> "" Then CProwSetCreated = True
                ' The built text is returned only when it is non-empty. Otherwise control falls
                ' through to return the original mdx.
                If newMDX <> "" Then
                    Return newMDX
                End If
            Catch ex As Exception
            End Try
            ' Reached after an exception, or if the built text is empty.
            Return mdx
        End Function

    End Class
End Namespace
