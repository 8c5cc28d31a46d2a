' Handles a context-menu command that adds a calculated measure showing, for each position of a
' chosen hierarchy on the measure's axis, the measure's value there minus its value at the
' previous position, and then runs the rewritten query. The clicked item's Tag gives the hierarchy
' to step along, and its parent item's Tag gives the source measure, either as a
' QueryTableParserMember or as an ADOMD Member. From these it picks a base result, writes a named
' set and a calculated member into the WITH section, and rebuilds the measure's axis with the new
' member listed right after the source measure. The finished MDX is stored in a fresh QueryHistory
' entry in mvarQueryInternalBase and passed to ExecuteInternalQuery. When table operations are
' active, it may first reload a stored base MDX and afterwards store the new query back as that
' base.
#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer On

#End Region

#Region "Imports Statements"

Imports System.Linq
Imports GarroTix.Strings
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

#End Region

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

#Region "Context Menu Handlers"

#Region "Measures"

#Region "Difference"

        ''' <summary>
        ''' Every failed guard leaves with Exit Sub and no message, so a menu item with an
        ''' unexpected Tag simply does nothing. Only exceptions raised inside the Try are reported,
        ''' through GarroTix.Orion.Utility.E.
        ''' </summary>
        Protected NotOverridable Overrides Sub OnMeasureDifferenceOnly(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim sDimensionMember As String = ""
            Dim sDimensionCaption As String = ""
            Dim sMultidimensionalExpression As String = ""
            ' Stays at AxisIndexUndefined unless the owner Tag matches one of the two member types
            ' handled below. The guards after the Select then stop the command.
            Dim oTableAxisIndex As QueryContext.TableAxisIndexEnum = QueryContext.TableAxisIndexEnum.AxisIndexUndefined
            Dim oHeirarchy As Heirarchy = Nothing
            Dim sSetUniqueName As String
            Dim oItem As ToolStripMenuItem

            If sender Is Nothing Then Exit Sub

            ' The type test is an exact match, so an instance of a class derived from
            ' ToolStripMenuItem is rejected here as well.
            If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
            oItem = DirectCast(sender, ToolStripMenuItem)
            If oItem Is Nothing Then Exit Sub
            If oItem.Tag Is Nothing Then Exit Sub
            ' The hierarchy Tag must also be exactly Heirarchy. It is cast again later to read the
            ' unique name of the hierarchy whose CurrentMember is ranked.
            If oItem.Tag.GetType IsNot GetType(Heirarchy) Then Exit Sub

            ' The parent menu item carries the measure that was right-clicked, so a submenu item
            ' with no parent has nothing to work on.
            If oItem.OwnerItem Is Nothing Then Exit Sub
            If oItem.OwnerItem.Tag Is Nothing Then Exit Sub
            ' Any exception below ends the action and is passed to the error handler.
            Try
                ' Dispatches on the exact runtime type of the parent's Tag. Any other type matches
                ' no case, leaving the locals at their defaults so that the checks after the
                ' Select exit.
                Select Case True
                    Case oItem.OwnerItem.Tag.GetType Is GetType(QueryTableParserMember)
                        Dim oQueryTableParserMember As QueryTableParserMember

                        oQueryTableParserMember = DirectCast(oItem.OwnerItem.Tag, QueryTableParserMember)

                        If oQueryTableParserMember Is Nothing Then Exit Sub
                        If oQueryTableParserMember.Level Is Nothing Then Exit Sub
                        ' Only members of a measure level can be differenced, so clicks on
                        ' ordinary dimension members are ignored.
                        If Not oQueryTableParserMember.Level.IsMeasureLevel Then Exit Sub

                        sDimensionMember = oQueryTableParserMember.UniqueName
                        sDimensionCaption = oQueryTableParserMember.Caption
                        oHeirarchy = oQueryTableParserMember.Level.Heirarchy
                        oTableAxisIndex = oQueryTableParserMember.TableAxisIndex
                    Case oItem.OwnerItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        Dim oMicrosoftMember As Microsoft.AnalysisServices.AdomdClient.Member

                        oMicrosoftMember = DirectCast(oItem.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

                        If oMicrosoftMember Is Nothing Then Exit Sub
                        Dim oLevel As Level = Nothing
                        ' An ADOMD Member carries only a level name, so the level is looked up in
                        ' the selected cube to learn whether it is a measure level and to reach
                        ' its hierarchy.
                        oLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(oMicrosoftMember.LevelName)
                        If oLevel Is Nothing Then Exit Sub
                        If Not oLevel.IsMeasureLevel Then Exit Sub

                        sDimensionMember = oMicrosoftMember.UniqueName
                        sDimensionCaption = oMicrosoftMember.Caption
                        oHeirarchy = oLevel.Heirarchy
                        ' The parser member already knows its axis, but for an ADOMD Member the
                        ' axis comes from GetTableAxisIndex.
                        oTableAxisIndex = GetTableAxisIndex(oMicrosoftMember)
                End Select

                If oHeirarchy Is Nothing Then Exit Sub
                If sDimensionMember = "" Then Exit Sub
                If sDimensionCaption = "" Then Exit Sub
                ' An axis index of -1 stops the command, because the later set and axis rebuilding
                ' only handle the column and row axes.
                If oTableAxisIndex = -1 Then Exit Sub

                CheckForDesigner()

                ' In designer mode no query is built here. The flag is cleared before the call,
                ' and the command is forwarded to DesignerCommandClick under the "DiffOnly" key
                ' with the member's unique name and caption.
                If IsItDesigner Then
                    Try
                        IsItDesigner = False
                        DesignerCommandClick(sender, Nothing, "DiffOnly", False, sDimensionMember, Nothing, "", sDimensionCaption, Nothing, Nothing)
                    Catch ex As System.Exception
                        ' A failure in the designer path is reported and the sub still exits, so
                        ' the normal query path never runs as a fallback.
                        GarroTix.Orion.Utility.E(ex)
                    End Try
                    Exit Sub
                End If

                Dim oBaseResult As QueryContext.QueryTableResult

                ' When table operations are active and a base MDX was stored in the table style,
                ' the new query is built from that stored base rather than from the displayed
                ' result. This keeps rows or columns added earlier by those operations out of the
                ' rewrite.
                If QueryTableResult.TableOperationsList.Count > 0 AndAlso
                        (Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then

                    Dim sQueryMdx As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    oBaseResult = New QueryContext.QueryTableResult(QueryTableResult.SelectedCube, sQueryMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                    oBaseResult.DisplayMode = QueryTableResult.DisplayMode
                    ' The base result takes the current display mode and operations list, so the
                    ' later check of TableOperationsList.Count still sees the active operations.
                    oBaseResult.TableOperationsList = QueryTableResult.TableOperationsList

                    Try
                        For Each oQueryMeasure As QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                            ' Measures whose caption contains SUMA_STRING or AVG_STRING are left
                            ' out of the base, so the sum and average measures are not carried
                            ' into the rebuilt measure list. An exception while copying is
                            ' swallowed, keeping whatever measures were copied before it.
                            If Not (oQueryMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse oQueryMeasure.MeasureCaption.Contains(AVG_STRING)) Then
                                oBaseResult.QueryMeasures.Add(oQueryMeasure)
                            End If
                        Next
                    Catch ex As System.Exception
                        '' Do nothing
                    End Try

                Else
                    ' Without stored table operations, the live result is used directly, and every
                    ' later read of oBaseResult reads the current query's clauses and axes.
                    oBaseResult = QueryTableResult
                End If

                ' Builds the difference formula as a template whose SET_|, DIMENSION_| and
                ' MEASURE_| markers are replaced once their names are known. Rank is 1-based and
                ' Item is 0-based, so Item(Rank-1) is the current member's own tuple and
                ' Item(Rank-2) the one before it. For a current member ranked 3, the formula is
                ' the measure at Item(2) minus the measure at Item(1).
                sMultidimensionalExpression += "'|"
                sMultidimensionalExpression += "(SET_|.Item(Rank ((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|)|"
                sMultidimensionalExpression += "-|"
                sMultidimensionalExpression += "(SET_|.Item(Rank ((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)|"
                sMultidimensionalExpression += "'|"
                sMultidimensionalExpression = Replace(sMultidimensionalExpression, "MEASURE_|", sDimensionMember)

                ' The suffix " Diff-S" is added to the caption before GetMemberUniqueName turns it
                ' into a member name under [Measures]. The returned name is used both as the
                ' calculated member's name and as its entry in the measure list.
                sDimensionCaption += " Diff-S"
                sDimensionCaption = GetMemberUniqueName("[Measures]", sDimensionCaption, oBaseResult)
                If sDimensionCaption = "" Then Exit Sub

                Dim sOtherUniqueName As String = ""

                sOtherUniqueName = DirectCast(oItem.Tag, Heirarchy).UniqueName

                If sOtherUniqueName = "" Then Exit Sub

                ' The CurrentMember that is ranked belongs to the hierarchy taken from the clicked
                ' item, not to the measures hierarchy.
                sMultidimensionalExpression = Replace(sMultidimensionalExpression, "DIMENSION_|", sOtherUniqueName)

                Dim Measure As QueryContext.QueryMeasure

                ' On AS2K5 servers only, the source measure's format string is appended after the
                ' formula's closing quote. This gives the difference the same number format as the
                ' measure it comes from.
                If oBaseResult.SelectedCube.ServerType = OlapServerType.AS2K5 Then
                    Measure = Nothing
                    Measure = oBaseResult.QueryMeasures(sDimensionMember)

                    If Measure IsNot Nothing AndAlso Not Measure.FormatStringToUse = "" Then
                        sMultidimensionalExpression += ",FORMAT_STRING= '" & Measure.FormatStringToUse & "'"
                    End If
                End If

                Dim sSetMdx As String = ""
                Dim sSetSuffix As String = ""

                sSetMdx = ""
                sSetSuffix = ""
                ' The named set extracts the members of the chosen hierarchy from the axis that
                ' holds the measure, Axis(0) for columns and Axis(1) for rows. This gives Rank and
                ' Item their order. GetSetUniqueName receives a different suffix for each axis,
                ' and an empty name aborts.
                Select Case oTableAxisIndex
                    Case QueryContext.TableAxisIndexEnum.TableColumnAxisIndex

                        sSetSuffix += "CubePlayerColumnDifferenceSet"
                        sSetUniqueName = GetSetUniqueName(sSetSuffix, oBaseResult)
                        If sSetUniqueName = "" Then Exit Sub

                        sSetMdx += "SET|"
                        sSetMdx += sSetUniqueName & "|"
                        sSetMdx += "AS|"
                        sSetMdx += "'|"
                        sSetMdx += "Extract ( Axis(0) , " & sOtherUniqueName & ")|"
                        sSetMdx += "'|"

                    Case QueryContext.TableAxisIndexEnum.TableRowAxisIndex

                        sSetSuffix += "CubePlayerRowDifferenceSet"
                        sSetUniqueName = GetSetUniqueName(sSetSuffix, oBaseResult)
                        If sSetUniqueName = "" Then Exit Sub

                        sSetMdx += "SET|"
                        sSetMdx += sSetUniqueName & "|"
                        sSetMdx += "AS|"
                        sSetMdx += "'|"
                        sSetMdx += "Extract ( Axis(1) , " & sOtherUniqueName & ")|"
                        sSetMdx += "'|"

                End Select

                ' The set name is filled in last because it is known only after the axis branch
                ' above has run.
                sMultidimensionalExpression = Replace(sMultidimensionalExpression, "SET_|", sSetUniqueName)

                ' The member definition takes the MEMBER name AS 'formula' form, and the format
                ' string follows the formula when one was added.
                sMultidimensionalExpression = "MEMBER|" & sDimensionCaption & "|AS|" & sMultidimensionalExpression

                Dim sColsString As String = ""

                Dim sRowsString As String = ""
                Dim sColsDimPropsString As String = ""
                Dim sRowsDimPropsString As String = ""
                Dim sSetMDXString As String = ""

                Dim oColsExpressionList As New GarroTix.Strings.CPStrings

                ' Axis 0 is read as columns and axis 1 as rows, each both with and without its
                ' dimension properties. An axis that is missing leaves its strings empty.
                If oBaseResult.QueryAxisObjects.Count > 0 Then
                    sColsString = oBaseResult.QueryAxisObjects(0).NoDimensionPropertiesString
                    sColsDimPropsString += oBaseResult.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If

                If oBaseResult.QueryAxisObjects.Count > 1 Then
                    sRowsString = oBaseResult.QueryAxisObjects(1).NoDimensionPropertiesString
                    sRowsDimPropsString += oBaseResult.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If

                Dim sMeasureExicerpt As String = ""

                ' Rebuilds the comma-separated measure list and inserts the new calculated member
                ' right after the source measure. For measures A, B and C with B as the source,
                ' the list reads A, B, B Diff-S, C.
                For Each Measure In oBaseResult.QueryMeasures
                    If sMeasureExicerpt <> "" Then
                        sMeasureExicerpt += ",|"
                    End If

                    sMeasureExicerpt += Measure.MeasureName

                    If Measure.MeasureName.Equals(sDimensionMember) Then
                        sMeasureExicerpt += ",|"
                        sMeasureExicerpt += sDimensionCaption
                    End If
                Next

                Dim sColsMdx As String = ""
                Dim sRowsMdx As String = ""

                ' Only the axis that holds the measure is rewritten. The other axis is copied from
                ' the base with its NON EMPTY flag and its dimension properties.
                Select Case oTableAxisIndex
                    Case QueryContext.TableAxisIndexEnum.TableColumnAxisIndex

                        If sRowsString <> "" Then

                            sRowsMdx = ""

                            If oBaseResult.IsNonEmptyDefinedOnRow Then
                                sRowsMdx += "NON EMPTY|"
                            End If

                            sRowsMdx += sRowsString & "|"

                            If sRowsDimPropsString <> "" Then
                                sRowsMdx += "DIMENSION PROPERTIES|"
                                sRowsMdx += sRowsDimPropsString & "|"
                            End If

                        End If

                        If sColsString <> "" AndAlso sMeasureExicerpt <> "" Then

                            Dim oRowsExpressionList As New GarroTix.Strings.CPStrings

                            ' The list is filled with the hierarchies on the column axis, and its
                            ' entries are compared below with the measures hierarchy's unique name
                            ' to find where the measure set belongs.
                            oBaseResult.ExtractColumnDimensions(oRowsExpressionList, True)

                            sColsMdx = ""

                            If Not oRowsExpressionList Is Nothing AndAlso oRowsExpressionList.Count > 0 Then

                                If oBaseResult.IsNonEmptyDefinedOnColumn Then
                                    sColsMdx += "NON EMPTY|"
                                End If

                                Select Case oRowsExpressionList.Count

                                    ' With a single hierarchy on the axis, that hierarchy must be
                                    ' the measures, so the axis becomes just the rebuilt measure
                                    ' set.
                                    Case 1
                                        sColsMdx += "{|"
                                        sColsMdx += sMeasureExicerpt & "|"
                                        sColsMdx += "}|"

                                    Case 2

                                        sColsMdx += "CrossJoin|"
                                        sColsMdx += "(|"

                                        Dim nIndex As Integer

                                        ' Finds the position of the measures hierarchy. If it is
                                        ' not found, nIndex ends equal to Count.
                                        For nIndex = 0 To oRowsExpressionList.Count - 1
                                            If oRowsExpressionList.Item(nIndex).Equals(DirectCast(oHeirarchy, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then
                                                Exit For
                                            End If
                                        Next

                                        ' With two hierarchies, the measure set keeps the
                                        ' measures' position. When the measures come first, the
                                        ' other hierarchy is the last entry. In every other case,
                                        ' including when the measures are not found, the first
                                        ' entry is extracted and the measures come second.
                                        If nIndex = 0 Then
                                            sColsMdx += "{|"
                                            sColsMdx += sMeasureExicerpt & "|"
                                            sColsMdx += "}|"
                                            sColsMdx += ",|"
                                            sColsMdx += oBaseResult.QueryAxisObjects(0).GetExtractString(oRowsExpressionList.Item(oRowsExpressionList.Count - 1))
                                        Else
                                            sColsMdx += oBaseResult.QueryAxisObjects(0).GetExtractString(oRowsExpressionList.Item(0))
                                            sColsMdx += ",|"
                                            sColsMdx += "{|"
                                            sColsMdx += sMeasureExicerpt & "|"
                                            sColsMdx += "}|"
                                        End If

                                        sColsMdx += ")|"

                                    ' With three or more hierarchies, the axis is rebuilt as a
                                    ' CrossJoin that keeps every hierarchy's position, and every
                                    ' hierarchy other than the measures is taken from the current
                                    ' axis through GetExtractString.
                                    Case Is > 2

                                        Dim nIndex As Integer

                                        For nIndex = 0 To oRowsExpressionList.Count - 1
                                            If oRowsExpressionList.Item(nIndex).Equals(DirectCast(oHeirarchy, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then
                                                Exit For
                                            End If
                                        Next

                                        Dim sSetExpression As String = ""

                                        Select Case True
                                            ' When the measures come first, all remaining
                                            ' hierarchies are passed together, comma-separated, to
                                            ' a single GetExtractString and crossjoined after the
                                            ' measure set.
                                            Case nIndex = 0
                                                sColsMdx += "CrossJoin|"
                                                sColsMdx += "(|"

                                                sColsMdx += "{|"
                                                sColsMdx += sMeasureExicerpt & "|"
                                                sColsMdx += "}|"
                                                sColsMdx += ",|"
                                                For nIndex1 As Integer = 1 To oRowsExpressionList.Count - 1
                                                    If sSetExpression <> "" Then sSetExpression += ","
                                                    sSetExpression += oRowsExpressionList.Item(nIndex1)
                                                Next
                                                sColsMdx += oBaseResult.QueryAxisObjects(0).GetExtractString(sSetExpression)
                                                sColsMdx += ")|"
                                            ' When the measures come last, all the earlier
                                            ' hierarchies are extracted together and crossjoined
                                            ' before the measure set.
                                            Case nIndex = oRowsExpressionList.Count - 1
                                                sColsMdx += "CrossJoin|"
                                                sColsMdx += "(|"
                                                For nIndex1 As Integer = 0 To oRowsExpressionList.Count - 2
                                                    If sSetExpression <> "" Then sSetExpression += ","
                                                    sSetExpression += oRowsExpressionList.Item(nIndex1)
                                                Next
                                                sColsMdx += oBaseResult.QueryAxisObjects(0).GetExtractString(sSetExpression)
                                                sColsMdx += ",|"
                                                sColsMdx += "{|"
                                                sColsMdx += sMeasureExicerpt & "|"
                                                sColsMdx += "}|"
                                                sColsMdx += ")|"
                                            ' When the measures are in the middle, the result is a
                                            ' left-nested chain. For four entries with the
                                            ' measures at index 2, it reads
                                            ' CrossJoin(CrossJoin(CrossJoin(E0,E1),{M}),E3). If
                                            ' the measures are not in the list, nIndex equals
                                            ' Count, and no entry in this branch becomes the
                                            ' measure set.
                                            Case Else
                                                Dim sFirstSetExpression As String = ""

                                                sFirstSetExpression += "CrossJoin|"
                                                sFirstSetExpression += "(|"

                                                sFirstSetExpression += oBaseResult.QueryAxisObjects(0).GetExtractString(oRowsExpressionList.Item(0))
                                                sFirstSetExpression += ",|"
                                                If nIndex = 1 Then
                                                    sFirstSetExpression += "{|"
                                                    sFirstSetExpression += sMeasureExicerpt & "|"
                                                    sFirstSetExpression += "}|"
                                                Else
                                                    sFirstSetExpression += oBaseResult.QueryAxisObjects(0).GetExtractString(oRowsExpressionList.Item(1))
                                                End If
                                                sFirstSetExpression += ")|"

                                                ' The Count is above 2 in this branch, so this value
                                                ' is never negative and the block always runs.
                                                Dim nTotalPosToMeasure As Integer = oRowsExpressionList.Count - 3

                                                If nTotalPosToMeasure >= 0 Then
                                                    ' Writes one opening CrossJoin( for each entry from
                                                    ' index 2 onward. Each is closed by the matching
                                                    ' ")|" in the second loop, so both loops must cover
                                                    ' the same range.
                                                    For i As Integer = 2 To oRowsExpressionList.Count - 1
                                                        sColsMdx += "CrossJoin|"
                                                        sColsMdx += "(|"
                                                    Next
                                                    sColsMdx += sFirstSetExpression
                                                    For i As Integer = 2 To oRowsExpressionList.Count - 1
                                                        sSetExpression = oRowsExpressionList.Item(i)
                                                        sColsMdx += ",|"
                                                        If sSetExpression.Equals(DirectCast(oHeirarchy, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then
                                                            sColsMdx += "{|"
                                                            sColsMdx += sMeasureExicerpt & "|"
                                                            sColsMdx += "}|"
                                                        Else
                                                            sColsMdx += oBaseResult.QueryAxisObjects(0).GetExtractString(sSetExpression)
                                                        End If
                                                        sColsMdx += ")|"
                                                    Next
                                                End If

                                        End Select

                                End Select

                                ' Dimension properties are attached only when an axis expression
                                ' was actually produced.
                                If sColsMdx <> "" AndAlso sColsDimPropsString <> "" Then
                                    sColsMdx += "DIMENSION PROPERTIES|"
                                    sColsMdx += sColsDimPropsString & "|"
                                End If

                            End If

                        End If

                    ' This is the mirror of the column case. Columns are copied from the base, and
                    ' the row axis is rebuilt around the measure set through QueryAxisObjects(1).
                    Case QueryContext.TableAxisIndexEnum.TableRowAxisIndex

                        If sColsString <> "" Then

                            sColsMdx = ""

                            If oBaseResult.IsNonEmptyDefinedOnColumn Then
                                sColsMdx += "NON EMPTY|"
                            End If

                            sColsMdx += sColsString & "|"

                            If sColsDimPropsString <> "" Then
                                sColsMdx += "DIMENSION PROPERTIES|"
                                sColsMdx += sColsDimPropsString & "|"
                            End If
                        End If

                        If sRowsString <> "" AndAlso sMeasureExicerpt <> "" Then

                            Dim oColsExpressionList1 As New GarroTix.Strings.CPStrings

                            ' The row axis hierarchies are compared with the measures hierarchy in
                            ' the same way as on the column side.
                            oBaseResult.ExtractRowDimensions(oColsExpressionList1, True)

                            sRowsMdx = ""

                            If Not oColsExpressionList1 Is Nothing AndAlso oColsExpressionList1.Count > 0 Then

                                If oBaseResult.IsNonEmptyDefinedOnRow Then
                                    sRowsMdx += "NON EMPTY|"
                                End If

                                Select Case oColsExpressionList1.Count

                                    ' A single row hierarchy can only be the measures, so rows
                                    ' become just the rebuilt measure set.
                                    Case 1
                                        sRowsMdx += "{|"
                                        sRowsMdx += sMeasureExicerpt & "|"
                                        sRowsMdx += "}|"

                                    Case 2

                                        sRowsMdx += "CrossJoin|"
                                        sRowsMdx += "(|"

                                        Dim nIndex As Integer

                                        For nIndex = 0 To oColsExpressionList1.Count - 1
                                            If oColsExpressionList1.Item(nIndex).Equals(DirectCast(oHeirarchy, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then
                                                Exit For
                                            End If
                                        Next

                                        ' When the measures come first, the other row hierarchy
                                        ' follows them. Any other index, including not found, puts
                                        ' the first hierarchy before the measures.
                                        If nIndex = 0 Then
                                            sRowsMdx += "{|"
                                            sRowsMdx += sMeasureExicerpt & "|"
                                            sRowsMdx += "}|"
                                            sRowsMdx += ",|"
                                            sRowsMdx += oBaseResult.QueryAxisObjects(1).GetExtractString(oColsExpressionList1.Item(oColsExpressionList1.Count - 1))
                                        Else
                                            sRowsMdx += oBaseResult.QueryAxisObjects(1).GetExtractString(oColsExpressionList1.Item(0))
                                            sRowsMdx += ",|"
                                            sRowsMdx += "{|"
                                            sRowsMdx += sMeasureExicerpt & "|"
                                            sRowsMdx += "}|"
                                        End If

                                        sRowsMdx += ")|"

                                    Case Is > 2

                                        Dim nIndex As Integer

                                        For nIndex = 0 To oColsExpressionList1.Count - 1
                                            If oColsExpressionList1.Item(nIndex).Equals(DirectCast(oHeirarchy, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then
                                                Exit For
                                            End If
                                        Next

                                        Dim sSetExpression As String = ""

                                        Select Case True

                                            ' When the measures come first on rows, the remaining
                                            ' row hierarchies are extracted together and
                                            ' crossjoined after them.
                                            Case nIndex = 0
                                                sRowsMdx += "CrossJoin|"
                                                sRowsMdx += "(|"

                                                sRowsMdx += "{|"
                                                sRowsMdx += sMeasureExicerpt & "|"
                                                sRowsMdx += "}|"
                                                sRowsMdx += ",|"
                                                For nIndex1 As Integer = 1 To oColsExpressionList1.Count - 1
                                                    If sSetExpression <> "" Then sSetExpression += ","
                                                    sSetExpression += oColsExpressionList1.Item(nIndex1)
                                                Next
                                                sRowsMdx += oBaseResult.QueryAxisObjects(1).GetExtractString(sSetExpression)
                                                sRowsMdx += ")|"

                                            ' When the measures come last on rows, the earlier
                                            ' hierarchies are extracted together and placed before
                                            ' the measure set.
                                            Case nIndex = oColsExpressionList1.Count - 1
                                                sRowsMdx += "CrossJoin|"
                                                sRowsMdx += "(|"
                                                For nIndex1 As Integer = 0 To oColsExpressionList1.Count - 2
                                                    If sSetExpression <> "" Then sSetExpression += ","
                                                    sSetExpression += oColsExpressionList1.Item(nIndex1)
                                                Next
                                                sRowsMdx += oBaseResult.QueryAxisObjects(1).GetExtractString(sSetExpression)
                                                sRowsMdx += ",|"
                                                sRowsMdx += "{|"
                                                sRowsMdx += sMeasureExicerpt & "|"
                                                sRowsMdx += "}|"
                                                sRowsMdx += ")|"

                                            ' This builds the same left-nested chain as the column
                                            ' case, with the number of openings and closings both
                                            ' driven by Count minus 2.
                                            Case Else
                                                Dim sFirstSetExpression As String = ""

                                                sFirstSetExpression += "CrossJoin|"
                                                sFirstSetExpression += "(|"

                                                sFirstSetExpression += oBaseResult.QueryAxisObjects(1).GetExtractString(oColsExpressionList1.Item(0))
                                                sFirstSetExpression += ",|"

                                                If nIndex = 1 Then
                                                    sFirstSetExpression += "{|"
                                                    sFirstSetExpression += sMeasureExicerpt & "|"
                                                    sFirstSetExpression += "}|"
                                                Else
                                                    sFirstSetExpression += oBaseResult.QueryAxisObjects(1).GetExtractString(oColsExpressionList1.Item(1))
                                                End If

                                                sFirstSetExpression += ")|"

                                                Dim nTotalPosToMeasure As Integer = oColsExpressionList1.Count - 3

                                                If nTotalPosToMeasure >= 0 Then

                                                    For i As Integer = 2 To oColsExpressionList1.Count - 1
                                                        sRowsMdx += "CrossJoin|"
                                                        sRowsMdx += "(|"
                                                    Next

                                                    sRowsMdx += sFirstSetExpression

                                                    For i As Integer = 2 To oColsExpressionList1.Count - 1
                                                        sSetExpression = oColsExpressionList1.Item(i)
                                                        sRowsMdx += ",|"
                                                        If sSetExpression.Equals(DirectCast(oHeirarchy, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then
                                                            sRowsMdx += "{|"
                                                            sRowsMdx += sMeasureExicerpt & "|"
                                                            sRowsMdx += "}|"
                                                        Else
                                                            sRowsMdx += oBaseResult.QueryAxisObjects(1).GetExtractString(sSetExpression)
                                                        End If
                                                        sRowsMdx += ")|"
                                                    Next
                                                End If

                                        End Select

                                End Select

                                ' Row dimension properties are added only when a row expression
                                ' exists.
                                If sRowsMdx <> "" AndAlso sRowsDimPropsString <> "" Then
                                    sRowsMdx += "DIMENSION PROPERTIES|"
                                    sRowsMdx += sRowsDimPropsString & "|"
                                End If

                            End If

                        End If

                End Select

                ' A SELECT needs axis 0, so the command stops when no column expression could be
                ' built.
                If sColsMdx = "" Then Exit Sub

                Dim sNewMdx As String = ""

                ' The WITH section keeps the base's existing clause, then adds the named set, and
                ' then the calculated member. The WITH keyword is written only once, before
                ' whichever piece comes first, and the set is written before the member that names
                ' it.
                If Not oBaseResult.WithClause = "" Then
                    sNewMdx += "WITH|" & oBaseResult.WithClause & "|"
                End If
                If Not sSetMdx = "" Then

                    If sNewMdx = "" Then sNewMdx += "WITH|"
                    sNewMdx += sSetMdx & "|"

                End If

                If Not sSetMDXString = "" Then

                    If sNewMdx = "" Then sNewMdx += "WITH|"
                    sNewMdx += sSetMDXString & "|"

                End If

                If Not sMultidimensionalExpression = "" Then

                    If sNewMdx = "" Then sNewMdx += "WITH|"
                    sNewMdx += sMultidimensionalExpression & "|"

                End If

                If Not sNewMdx = "" Then
                    ' GetWithMdx is applied only when a WITH section exists. The SELECT part is
                    ' then appended after its result.
                    sNewMdx = GetWithMdx(sNewMdx)
                End If

                sNewMdx += "SELECT|"
                sNewMdx += sColsMdx & "|"
                sNewMdx += "ON AXIS(0)|"

                ' The row axis is optional, so a query with the measure on columns and no rows
                ' still returns columns only.
                If Not sRowsMdx = "" Then
                    sNewMdx += ",|"
                    sNewMdx += sRowsMdx & "|"
                    sNewMdx += "ON AXIS(1)|"
                End If

                sNewMdx += "FROM|"
                sNewMdx += oBaseResult.CubeName & "|"

                If Not oBaseResult.WhereClause = "" Then
                    ' The base's WHERE clause is reused, so the new query keeps the current
                    ' slicer.
                    sNewMdx += "WHERE|" & oBaseResult.WhereClause
                End If

                ' OptimizeMdxCommand runs before CELL PROPERTIES is added. That clause is appended
                ' afterwards with line breaks and is never passed through it.
                sNewMdx = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(sNewMdx)

                If Not oBaseResult.CellPropertiesClause = "" Then
                    sNewMdx += vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & oBaseResult.CellPropertiesClause
                End If

                If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing

                ' A new history entry of type MeasureDifferenceCalculations replaces any previous
                ' one and shares the parent of the existing query histories.
                mvarQueryInternalBase = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.MeasureDifferenceCalculations)

                ' The short name removes "[Measures]", dots and brackets. For "[Measures].[Unit
                ' Sales]" this gives ".[Unit Sales]", then "[Unit Sales]", then "Unit Sales". Dots
                ' inside the measure's own name are removed too.
                mvarQueryInternalBase.ShortName = Replace(sDimensionMember, "[Measures]", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")

                mvarQueryInternalBase.ItemUniqueName = sDimensionMember
                ' The display name is the localized label followed by the short name in
                ' parentheses.
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS & "(" & mvarQueryInternalBase.ShortName & ")"

                ' When table operations are active, the query is stored first as the new base MDX,
                ' in both the style and the field, and only then extended by
                ' AdditionalRowsAndColumnsCalculation. A later command can then rebuild from this
                ' version without the extra rows and columns.
                If TestingMod_SumAndAverage Then
                    If oBaseResult.TableOperationsList.Count > 0 Then
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", sNewMdx)
                        TableOperationsBaseMDX = sNewMdx
                        sNewMdx = AdditionalRowsAndColumnsCalculation(sender, e, oBaseResult, sNewMdx)
                    End If
                End If

                ' The query runs only when a non-empty MDX string results. An empty return from
                ' the additional calculation skips execution.
                If Not sNewMdx = "" Then
                    ExecuteInternalQuery(sNewMdx, False)
                End If

            Catch ex As System.Exception
                ' Any exception from building or running the query is passed to the common error
                ' handler, and no query is run after it.
                GarroTix.Orion.Utility.E(ex)
            End Try

        End Sub

#End Region

#End Region

#End Region

    End Class
End Namespace
