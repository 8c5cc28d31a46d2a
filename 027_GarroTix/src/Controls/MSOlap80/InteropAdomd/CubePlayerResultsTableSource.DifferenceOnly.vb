' Handles the cube player's difference-only command by composing an MDX query from '|'-separated
' pieces and passing it to ExecuteInternalQuery. It first picks a working QueryTableResult. That
' is either the current one, or one rebuilt from a base query saved by an earlier run when table
' operations are active. From it the handler reads the axis strings, defines a named set that
' extracts one hierarchy from the axis carrying the measures, and writes one calculated member per
' measure that ranks against that set. These pieces are assembled into WITH, SELECT, FROM and
' WHERE parts, and a new QueryHistory is recorded in mvarQueryInternalBase. The text can then pass
' through the sum-and-average step, which also saves the base query that later runs reuse.
#Region "Imports"

Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.CallType
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Activities
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Exceptions

#End Region

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

#Region "OnDifferenceOnly()"

        ''' <summary>
        ''' Execute Generated MDX Query, Display Only Heirarchy Children Rows Difference Values For Each Member Based On Time Heirarchy Using Value - Previous Value.
        ''' </summary>
        Public NotOverridable Overrides Sub OnDifferenceOnly(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Builds a query that puts a calculated member after each measure holding its change
            ' from the previous member of the first hierarchy on the measures axis, then runs it.
            ' Any missing piece ends the handler before a query runs: no measures, no axis 0, no
            ' unique caption or set name, or no hierarchy. Any exception ends it and shows its
            ' message to the user.
            Try
                ' Variables ending in d hold axis 1 strings and the others axis 0 strings. The
                ' noDim strings become the body of an axis. The dimProp strings are written after
                ' DIMENSION PROPERTIES.
                Dim mdx As String
                Dim noDimPropStringd As String = ""
                Dim noDimPropString As String = ""
                Dim dimPropStringd As String = ""
                Dim dimPropString As String = ""
                Dim qtr As QueryTableResult
                ' Runs when table operations are listed and a base query was saved under
                ' 'TableOperationsBaseMDX' by the sum-and-average step near the end of this
                ' handler. In that case the handler works on a fresh result built from that saved
                ' MDX instead of the current QueryTableResult. The rebuilt result keeps the cube,
                ' the row and column hierarchy lists, the display mode and the table operations.
                If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                    Dim complexmdxx As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    qtr = New QueryTableResult(QueryTableResult.SelectedCube, complexmdxx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                    qtr.DisplayMode = QueryTableResult.DisplayMode
                    qtr.TableOperationsList = QueryTableResult.TableOperationsList
                    Try
                        ' Only measures whose caption contains neither SUMA_STRING nor AVG_STRING
                        ' are carried over, so a measure with either marker gets no difference
                        ' member. If the loop throws, the empty Catch keeps the measures added so
                        ' far and the handler goes on.
                        For Each qm As QueryMeasure In QueryTableResult.QueryMeasures
                            If Not qm.MeasureCaption.Contains(SUMA_STRING) AndAlso Not qm.MeasureCaption.Contains(AVG_STRING) Then
                                qtr.QueryMeasures.Add(qm)
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                Else
                    qtr = QueryTableResult
                End If
                If qtr.QueryMeasures Is Nothing Then Exit Sub
                If qtr.QueryMeasures.Count <= 0 Then Exit Sub

                ' Axis strings are read only for axes that exist. A missing axis 1 leaves its two
                ' strings empty and is handled later. An empty axis 0 set ends the handler at the
                ' check just after.
                If qtr.QueryAxisObjects.Count > 0 Then
                    noDimPropString = qtr.QueryAxisObjects(0).NoDimensionPropertiesString
                    dimPropString &= qtr.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If
                If qtr.QueryAxisObjects.Count > 1 Then
                    noDimPropStringd = qtr.QueryAxisObjects(1).NoDimensionPropertiesString
                    dimPropStringd &= qtr.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If
                If noDimPropString = "" Then Exit Sub

                Dim memberString As String = ""
                Dim caption As String = ""
                Dim cpstring As CPStrings = New CPStrings

                ' Builds the measure list for the rebuilt axis, with each original measure
                ' followed directly by its difference member and the items joined by ',|'. For
                ' measures A and B with difference names dA and dB the result is 'A,|dA,|B,|dB'.
                ' Each difference name is the caption plus ' Diff-S', passed through
                ' GetMemberUniqueName within [Measures]. cpstring keeps only the difference names,
                ' in measure order.
                For Each qm As QueryMeasure In qtr.QueryMeasures
                    If memberString <> "" Then memberString &= ",|"
                    memberString &= qm.MeasureName
                    caption = qm.MeasureCaption
                    caption &= " Diff-S"
                    caption = GetMemberUniqueName("[Measures]", caption, qtr)
                    If caption = "" Then Exit Sub
                    If memberString <> "" Then memberString &= ",|"
                    memberString &= caption
                    cpstring.Add(caption)
                Next
                If cpstring.Count = 0 Then Exit Sub

                Dim origHierarchy As Heirarchy = Nothing
                ' The hierarchy the difference set is built from is the first column dimension
                ' when measures sit on axis 0 and the first row dimension when they sit on axis 1.
                ' Any other position leaves it Nothing.
                Select Case qtr.MeasuresAxisPosition
                    Case 0
                        origHierarchy = qtr.GetFirstColumnDimension(True)
                    Case 1
                        origHierarchy = qtr.GetFirstRowDimension(True)
                End Select
                If origHierarchy Is Nothing Then Exit Sub


                Dim withMemberDifferenceString As String = ""
                ' Definitions are written only when every measure received a difference name. This
                ' keeps cpstring.Item(i) paired with QueryMeasures(i) in the loop.
                If cpstring.Count > 0 AndAlso cpstring.Count = qtr.QueryMeasures.Count Then
                    Dim memberName As String = ""
                    For i As Integer = 0 To cpstring.Count - 1
                        memberName = ""
                        memberName &= "'|"
                        ' Rank gives a 1-based position and Item takes a 0-based index, so
                        ' Item(Rank-1) is the current member and Item(Rank-2) the one before it in
                        ' the set. For a current member at rank 3, the value is the measure at
                        ' index 2 minus the measure at index 1. It is NULL when that earlier value
                        ' is 0. Each placeholder includes its trailing '|', so replacing it also
                        ' removes that separator.
                        memberName &= "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0,NULL,|"
                        memberName &= "(SET_|.Item(Rank ((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|)|"
                        memberName &= "-|"
                        memberName &= "(SET_|.Item(Rank ((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)|"
                        memberName &= ")|"
                        memberName &= "'|"
                        ' A FORMAT_STRING copying the measure's own format is added only for
                        ' Analysis Services servers, and only when the measure has a format
                        ' string.
                        If qtr.SelectedCube.ServerType = OlapServerType.AnalysisServices Then
                            If qtr.QueryMeasures(i).FormatString <> "" Then
                                memberName &= ",FORMAT_STRING= '" & qtr.QueryMeasures(i).FormatString & "'"
                            End If
                        End If
                        ' MEASURE_| and DIMENSION_| are filled in now. SET_| stays in place until
                        ' the set name is chosen further down.
                        memberName = Replace(memberName, "MEASURE_|", qtr.QueryMeasures(i).MeasureName)
                        memberName = Replace(memberName, "DIMENSION_|", origHierarchy.UniqueName)
                        ' Each definition takes the form 'MEMBER|name|AS|' followed by the quoted
                        ' expression. Definitions are concatenated with '|' between them.
                        memberName = "MEMBER" & "|" & cpstring.Item(i) & "|" & "AS" & "|" & memberName
                        withMemberDifferenceString &= memberName & "|"
                    Next
                End If
                If withMemberDifferenceString = "" Then Exit Sub

                Dim axisString As String = ""
                Dim measuresAxisString As String = ""
                Dim withDifferenceSetString As String = ""
                Dim topBottomSetString As String = ""
                Dim differenceSetString As String = ""
                ' The set the difference members rank against is Extract applied to the axis that
                ' carries the measures. It yields the distinct members of origHierarchy found on
                ' that axis, so 'previous' means the member before the current one in that set.
                ' GetSetUniqueName turns the base name into the name actually used, and an empty
                ' result ends the handler.
                Select Case qtr.MeasuresAxisPosition
                    Case 0
                        differenceSetString &= "CubePlayerColumnDifferenceSet"
                        differenceSetString = GetSetUniqueName(differenceSetString, qtr)
                        If differenceSetString = "" Then Exit Sub
                        withDifferenceSetString &= "SET" & "|"
                        withDifferenceSetString &= differenceSetString & "|"
                        withDifferenceSetString &= "AS" & "|"
                        withDifferenceSetString &= "'|"
                        withDifferenceSetString &= "Extract ( Axis(0) , " & origHierarchy.UniqueName & ")|"
                        withDifferenceSetString &= "'|"
                    Case 1
                        differenceSetString &= "CubePlayerRowDifferenceSet"
                        differenceSetString = GetSetUniqueName(differenceSetString, qtr)
                        If differenceSetString = "" Then Exit Sub
                        withDifferenceSetString &= "SET" & "|"
                        withDifferenceSetString &= differenceSetString & "|"
                        withDifferenceSetString &= "AS" & "|"
                        withDifferenceSetString &= "'|"
                        withDifferenceSetString &= "Extract ( Axis(1) , " & origHierarchy.UniqueName & ")|"
                        withDifferenceSetString &= "'|"
                End Select
                ' Now that the set name is known, every SET_| placeholder left in the member
                ' definitions is replaced with it.
                withMemberDifferenceString = Replace(withMemberDifferenceString, "SET_|", differenceSetString)

                Dim timeHierarchy As Heirarchy = Nothing
                ' The unique name of the cube's MeasureHeirarchy is used only to find where the
                ' measure list goes among the axis hierarchies. Without it the handler ends.
                timeHierarchy = qtr.SelectedCube.MeasureHeirarchy
                If timeHierarchy Is Nothing Then Exit Sub

                ' The axis that carries the measures is rebuilt around memberString, and the other
                ' axis is written back from its stored strings. In case 0, measuresAxisString
                ' holds the axis 1 text despite its name and is later placed ON AXIS(1).
                Select Case qtr.MeasuresAxisPosition
                    Case 0
                        If noDimPropStringd <> "" Then
                            measuresAxisString = ""
                            ' NON EMPTY on the copied axis 1 follows IsNonEmptyDefinedOnRow, and
                            ' its dimension properties are kept when present.
                            If qtr.IsNonEmptyDefinedOnRow Then
                                measuresAxisString &= "NON EMPTY" & "|"
                            End If
                            measuresAxisString &= noDimPropStringd & "|"
                            If dimPropStringd <> "" Then
                                measuresAxisString &= "DIMENSION PROPERTIES" & "|"
                                measuresAxisString &= dimPropStringd & "|"
                            End If
                        End If
                        If noDimPropString <> "" AndAlso memberString <> "" Then
                            Dim axispos0 As CPStrings = New CPStrings
                            ' axispos0 receives the unique names of the axis 0 hierarchies in
                            ' order. When it is empty, axisString stays empty and the handler ends
                            ' before a query runs.
                            qtr.ExtractColumnDimensions(axispos0, True)
                            axisString = ""
                            If Not axispos0 Is Nothing AndAlso axispos0.Count > 0 Then
                                If qtr.IsNonEmptyDefinedOnColumn Then
                                    axisString &= "NON EMPTY" & "|"
                                End If
                                Dim cdcount As Integer = axispos0.Count
                                Select Case cdcount
                                    Case 1
                                        ' With a single hierarchy on the axis, the axis becomes
                                        ' only the braced list of measures and difference members.
                                        axisString &= "{" & "|"
                                        axisString &= memberString & "|"
                                        axisString &= "}" & "|"
                                    Case 2
                                        axisString &= "CrossJoin" & "|"
                                        axisString &= "(" & "|"
                                        Dim counti As Integer
                                        ' The loop leaves counti at the first entry equal to the
                                        ' MeasureHeirarchy unique name, or at Count when no entry
                                        ' matches. For [X, Y], a match at X gives
                                        ' CrossJoin({list}, extract of Y). A match at Y, or no
                                        ' match at all, gives CrossJoin(extract of X, {list}).
                                        For counti = 0 To axispos0.Count - 1
                                            If axispos0(counti).Equals(timeHierarchy.UniqueName) Then
                                                Exit For
                                            End If
                                        Next
                                        If counti = 0 Then
                                            axisString &= "{" & "|"
                                            axisString &= memberString & "|"
                                            axisString &= "}" & "|"
                                            axisString &= "," & "|"
                                            axisString &= qtr.QueryAxisObjects(0).GetExtractString(axispos0(axispos0.Count - 1))
                                        Else
                                            axisString &= qtr.QueryAxisObjects(0).GetExtractString(axispos0(0))
                                            axisString &= "," & "|"
                                            axisString &= "{" & "|"
                                            axisString &= memberString & "|"
                                            axisString &= "}" & "|"
                                        End If
                                        axisString &= ")" & "|"
                                    Case Is > 2
                                        Dim counti As Integer
                                        ' With three or more hierarchies, a match at the first or
                                        ' last entry crosses the list with one GetExtractString
                                        ' call over all other names. Any other counti goes to the
                                        ' nested form.
                                        For counti = 0 To axispos0.Count - 1
                                            If axispos0(counti).Equals(timeHierarchy.UniqueName) Then Exit For
                                        Next
                                        Dim tempDimString As String = ""
                                        Select Case True
                                            Case counti = 0
                                                axisString &= "CrossJoin" & "|"
                                                axisString &= "(" & "|"
                                                axisString &= "{" & "|"
                                                axisString &= memberString & "|"
                                                axisString &= "}" & "|"
                                                axisString &= "," & "|"
                                                Dim counti1 As Integer
                                                For counti1 = 1 To axispos0.Count - 1
                                                    ' tempDimString joins the remaining names with
                                                    ' commas, for example 'Y,Z' for [X, Y, Z] matched at
                                                    ' X, and GetExtractString receives them as one
                                                    ' string.
                                                    If tempDimString <> "" Then tempDimString &= ","
                                                    tempDimString &= axispos0(counti1)
                                                Next
                                                axisString &= qtr.QueryAxisObjects(0).GetExtractString(tempDimString)
                                                axisString &= ")" & "|"
                                            Case counti = axispos0.Count - 1
                                                axisString &= "CrossJoin" & "|"
                                                axisString &= "(" & "|"
                                                Dim counti1 As Integer
                                                For counti1 = 0 To axispos0.Count - 2
                                                    If tempDimString <> "" Then tempDimString &= ","
                                                    tempDimString &= axispos0(counti1)
                                                Next
                                                axisString &= qtr.QueryAxisObjects(0).GetExtractString(tempDimString)
                                                axisString &= "," & "|"
                                                axisString &= "{" & "|"
                                                axisString &= memberString & "|"
                                                axisString &= "}" & "|"
                                                axisString &= ")" & "|"
                                            ' Builds a left-nested CrossJoin. tempDimSingle joins
                                            ' entries 0 and 1, then one 'CrossJoin(' opener per
                                            ' remaining entry is written first and each remaining
                                            ' entry closes one level. For [W, X, Y, Z] matched at
                                            ' Y the shape is CrossJoin(CrossJoin(CrossJoin(W, X),
                                            ' {list}), Z). If no entry matches, counti equals
                                            ' Count and no position receives memberString.
                                            Case Else
                                                Dim tempDimSingle As String = ""
                                                tempDimSingle &= "CrossJoin" & "|"
                                                tempDimSingle &= "(" & "|"
                                                tempDimSingle &= qtr.QueryAxisObjects(0).GetExtractString(axispos0(0))
                                                tempDimSingle &= "," & "|"
                                                ' When the match is entry 1, the braced list takes
                                                ' that place inside the innermost CrossJoin.
                                                If counti = 1 Then
                                                    tempDimSingle &= "{" & "|"
                                                    tempDimSingle &= memberString & "|"
                                                    tempDimSingle &= "}" & "|"
                                                Else
                                                    tempDimSingle &= qtr.QueryAxisObjects(0).GetExtractString(axispos0(1))
                                                End If
                                                tempDimSingle &= ")" & "|"
                                                Dim counti1 As Integer = axispos0.Count - 3
                                                If counti1 >= 0 Then
                                                    For counti1 = 2 To axispos0.Count - 1
                                                        axisString &= "CrossJoin" & "|"
                                                        axisString &= "(" & "|"
                                                    Next
                                                    axisString &= tempDimSingle
                                                    For counti1 = 2 To axispos0.Count - 1
                                                        tempDimString = axispos0(counti1)
                                                        axisString &= "," & "|"
                                                        If tempDimString.Equals(timeHierarchy.UniqueName) Then
                                                            axisString &= "{" & "|"
                                                            axisString &= memberString & "|"
                                                            axisString &= "}" & "|"
                                                        Else
                                                            axisString &= qtr.QueryAxisObjects(0).GetExtractString(tempDimString)
                                                        End If
                                                        axisString &= ")" & "|"
                                                    Next
                                                End If
                                        End Select
                                End Select
                                ' The axis's dimension properties are appended after the rebuilt
                                ' set expression.
                                If axisString <> "" AndAlso dimPropString <> "" Then
                                    axisString &= "DIMENSION PROPERTIES" & "|"
                                    axisString &= dimPropString & "|"
                                End If
                            End If
                        End If
                    ' Mirrors case 0 with the axes swapped. Axis 0 is written back under
                    ' IsNonEmptyDefinedOnColumn. Axis 1, held in measuresAxisString, is rebuilt
                    ' from ExtractRowDimensions with the same count rules and with
                    ' GetExtractString on the axis 1 object.
                    Case 1
                        ' noDimPropString is never empty here, because the handler has already
                        ' ended when it was.
                        If noDimPropString <> "" Then
                            axisString = ""
                            If qtr.IsNonEmptyDefinedOnColumn Then
                                axisString &= "NON EMPTY" & "|"
                            End If
                            axisString &= noDimPropString & "|"
                            If dimPropString <> "" Then
                                axisString &= "DIMENSION PROPERTIES" & "|"
                                axisString &= dimPropString & "|"
                            End If
                        End If
                        If noDimPropStringd <> "" AndAlso memberString <> "" Then
                            Dim axispos1 As CPStrings = New CPStrings
                            qtr.ExtractRowDimensions(axispos1, True)
                            measuresAxisString = ""
                            ' When the row list is empty, measuresAxisString stays empty and the
                            ' query is sent with axis 0 alone.
                            If Not axispos1 Is Nothing AndAlso axispos1.Count > 0 Then
                                If qtr.IsNonEmptyDefinedOnRow Then
                                    measuresAxisString &= "NON EMPTY" & "|"
                                End If
                                Dim cdcount As Integer = axispos1.Count
                                Select Case cdcount
                                    Case 1
                                        measuresAxisString &= "{" & "|"
                                        measuresAxisString &= memberString & "|"
                                        measuresAxisString &= "}" & "|"
                                    Case 2
                                        measuresAxisString &= "CrossJoin" & "|"
                                        measuresAxisString &= "(" & "|"
                                        Dim counti As Integer
                                        For counti = 0 To axispos1.Count - 1
                                            If axispos1(counti).Equals(timeHierarchy.UniqueName) Then
                                                Exit For
                                            End If
                                        Next
                                        If counti = 0 Then
                                            measuresAxisString &= "{" & "|"
                                            measuresAxisString &= memberString & "|"
                                            measuresAxisString &= "}" & "|"
                                            measuresAxisString &= "," & "|"
                                            measuresAxisString &= qtr.QueryAxisObjects(1).GetExtractString(axispos1(axispos1.Count - 1))
                                        Else
                                            measuresAxisString &= qtr.QueryAxisObjects(1).GetExtractString(axispos1(0))
                                            measuresAxisString &= "," & "|"
                                            measuresAxisString &= "{" & "|"
                                            measuresAxisString &= memberString & "|"
                                            measuresAxisString &= "}" & "|"
                                        End If
                                        measuresAxisString &= ")" & "|"
                                    Case Is > 2
                                        Dim counti As Integer
                                        For counti = 0 To axispos1.Count - 1
                                            If axispos1(counti).Equals(timeHierarchy.UniqueName) Then Exit For
                                        Next
                                        Dim tempDimString As String = ""
                                        Select Case True
                                            Case counti = 0
                                                measuresAxisString &= "CrossJoin" & "|"
                                                measuresAxisString &= "(" & "|"
                                                measuresAxisString &= "{" & "|"
                                                measuresAxisString &= memberString & "|"
                                                measuresAxisString &= "}" & "|"
                                                measuresAxisString &= "," & "|"
                                                Dim counti1 As Integer
                                                For counti1 = 1 To axispos1.Count - 1
                                                    If tempDimString <> "" Then tempDimString &= ","
                                                    tempDimString &= axispos1(counti1)
                                                Next
                                                measuresAxisString &= qtr.QueryAxisObjects(1).GetExtractString(tempDimString)
                                                measuresAxisString &= ")" & "|"
                                            Case counti = axispos1.Count - 1
                                                measuresAxisString &= "CrossJoin" & "|"
                                                measuresAxisString &= "(" & "|"
                                                Dim counti1 As Integer
                                                For counti1 = 0 To axispos1.Count - 2
                                                    If tempDimString <> "" Then tempDimString &= ","
                                                    tempDimString &= axispos1(counti1)
                                                Next
                                                measuresAxisString &= qtr.QueryAxisObjects(1).GetExtractString(tempDimString)
                                                measuresAxisString &= "," & "|"
                                                measuresAxisString &= "{" & "|"
                                                measuresAxisString &= memberString & "|"
                                                measuresAxisString &= "}" & "|"
                                                measuresAxisString &= ")" & "|"
                                            Case Else
                                                Dim tempDimSingle As String = ""
                                                tempDimSingle &= "CrossJoin" & "|"
                                                tempDimSingle &= "(" & "|"
                                                tempDimSingle &= qtr.QueryAxisObjects(1).GetExtractString(axispos1(0))
                                                tempDimSingle &= "," & "|"
                                                If counti = 1 Then
                                                    tempDimSingle &= "{" & "|"
                                                    tempDimSingle &= memberString & "|"
                                                    tempDimSingle &= "}" & "|"
                                                Else
                                                    tempDimSingle &= qtr.QueryAxisObjects(1).GetExtractString(axispos1(1))
                                                End If
                                                tempDimSingle &= ")" & "|"
                                                Dim counti1 As Integer = axispos1.Count - 3
                                                If counti1 >= 0 Then
                                                    For counti1 = 2 To axispos1.Count - 1
                                                        measuresAxisString &= "CrossJoin" & "|"
                                                        measuresAxisString &= "(" & "|"
                                                    Next

                                                    measuresAxisString &= tempDimSingle

                                                    For counti1 = 2 To axispos1.Count - 1
                                                        tempDimString = axispos1(counti1)
                                                        measuresAxisString &= "," & "|"
                                                        If tempDimString.Equals(timeHierarchy.UniqueName) Then
                                                            measuresAxisString &= "{" & "|"
                                                            measuresAxisString &= memberString & "|"
                                                            measuresAxisString &= "}" & "|"
                                                        Else
                                                            measuresAxisString &= qtr.QueryAxisObjects(1).GetExtractString(tempDimString)
                                                        End If
                                                        measuresAxisString &= ")" & "|"
                                                    Next
                                                End If
                                        End Select
                                End Select
                                If measuresAxisString <> "" AndAlso dimPropStringd <> "" Then
                                    measuresAxisString &= "DIMENSION PROPERTIES" & "|"
                                    measuresAxisString &= dimPropStringd & "|"
                                End If
                            End If
                        End If
                End Select
                ' Axis 0 is required. In case 0 it is empty when no column hierarchies were found.
                If axisString = "" Then Exit Sub

                mdx = ""
                ' The WITH part keeps the query's existing WITH clause first, then the difference
                ' set, then the members that name that set. 'WITH' is written once, by whichever
                ' piece comes first, and GetWithMdx is applied only when this part has text.
                If qtr.WithClause <> "" Then mdx &= "WITH" & "|" & qtr.WithClause & "|"
                If withDifferenceSetString <> "" Then
                    If mdx = "" Then mdx &= "WITH" & "|"
                    mdx &= withDifferenceSetString & "|"
                End If
                If topBottomSetString <> "" Then
                    If mdx = "" Then mdx &= "WITH" & "|"
                    mdx &= topBottomSetString & "|"
                End If
                If withMemberDifferenceString <> "" Then
                    If mdx = "" Then mdx &= "WITH" & "|"
                    mdx &= withMemberDifferenceString & "|"
                End If
                If mdx <> "" Then mdx = GetWithMdx(mdx)

                ' Puts axisString on AXIS(0) and adds AXIS(1) only when measuresAxisString has
                ' text. It then names the cube and adds the query's WHERE clause when there is
                ' one.
                mdx &= "SELECT|"
                mdx &= axisString & "|"
                mdx &= "ON AXIS(0)|"
                If measuresAxisString <> "" Then
                    mdx &= "," & "|"
                    mdx &= measuresAxisString & "|"
                    mdx &= "ON AXIS(1)|"
                End If
                mdx &= "FROM|"
                mdx &= qtr.CubeName & "|"
                If qtr.WhereClause <> "" Then
                    mdx &= "WHERE" & "|" & qtr.WhereClause
                End If
                ' OptimizeMdxCommand receives the whole '|'-separated text. CELL PROPERTIES is
                ' appended after that call with line breaks, so that clause is not passed through
                ' it.
                mdx = CommonRoutines.OptimizeMdxCommand(mdx)
                If qtr.CellPropertiesClause <> "" Then
                    mdx &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & qtr.CellPropertiesClause
                End If

                If mvarQueryInternalBase IsNot Nothing Then
                    mvarQueryInternalBase = Nothing
                End If
                ' A new QueryHistory on the parent of mvarQueryHistories replaces the previous
                ' mvarQueryInternalBase. It uses drill type ShowSpecificMeasure, the key '[All
                ' Measures]', and localized names that describe difference calculations over all
                ' measures.
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.ShowSpecificMeasure)
                mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.MEASURE_ALL
                mvarQueryInternalBase.ItemUniqueName = "[All Measures]"
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS & "(" & mvarQueryInternalBase.ShortName & ")"
                ' With TestingMod_SumAndAverage on and table operations present, the query built
                ' so far is saved both in the style and in TableOperationsBaseMDX.
                ' AdditionalRowsAndColumnsCalculation then returns the text to run. The saved copy
                ' is what the opening branch rebuilds from on a later run.
                If TestingMod_SumAndAverage Then
                    If qtr.TableOperationsList.Count > 0 Then
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", mdx)
                        TableOperationsBaseMDX = mdx
                        mdx = AdditionalRowsAndColumnsCalculation(sender, e, qtr, mdx)
                    End If
                End If
                ' The query runs only when the final text is non-empty, which can change after
                ' AdditionalRowsAndColumnsCalculation replaces it.
                If mdx <> "" Then
                    ExecuteInternalQuery(mdx, False)
                End If
            Catch ex As Exception
                ' Errors appear in a message box with an error icon and an empty title, and the
                ' handler returns without rethrowing.
                MessageBox.Show(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

#End Region

    End Class
End Namespace
