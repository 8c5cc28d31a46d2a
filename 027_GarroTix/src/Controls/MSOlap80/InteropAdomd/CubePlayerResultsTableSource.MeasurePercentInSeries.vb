' Builds and runs an MDX query for the Measure Percent in Series menu command of the cube player
' results table. The query adds a calculated member showing a chosen measure's value as a
' percentage of its sum over a set taken from the query's axes. The menu item's Tag supplies the
' measure, its hierarchy and its table axis. The current QueryTableResult supplies axis sets,
' dimension properties, NON EMPTY flags and the WITH, WHERE and cell properties clauses; when
' table operations are active, one rebuilt from a stored base MDX is used instead. The query is
' assembled as pipe-separated tokens, passed through GetWithMdx and
' CommonRoutines.OptimizeMdxCommand, recorded as a MeasureLevelPercentInSeries query history entry
' and handed to ExecuteInternalQuery, unless designer mode forwards the command to
' DesignerCommandClick instead.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.Runtime.InteropServices
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Widgets
Imports GarroTix.Strings
Imports C1.Win.C1Chart

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

#Region " Customize Results Menu "
#Region " Measure "

        ''' <summary>
        ''' OnMeasurePercentInSeries handles Results tab Measure Percent in Series menu commands
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>Creating "Measure_1 % Series" in row_set or col_set according select next scheme:</remarks>
        ''' <example>
        '''           select measure_1 / sum(series_set, measure_1) for each tuple on axis(0)
        '''           from cube
        '''           where ....</example>
        Protected NotOverridable Overrides Sub OnMeasurePercentInSeries(ByVal sender As Object, ByVal e As System.EventArgs)

            ' Only the Tag dispatch below fills these values. An unrecognized Tag type leaves them
            ' at these defaults (empty strings, Nothing, -1), and the checks after the result
            ' object is chosen then end the command quietly.
            Dim ParentIterationCapInitUniqueName As String = ""
            Dim ParentIterationCapCaption As String = ""
            Dim ParentIterationCapSet As String = ""
            Dim TableAxisIndex As TableAxisIndexEnum = -1
            Dim ParentHeirarchy As Heirarchy = Nothing

            ' The handler acts only on a ToolStripMenuItem whose Tag carries the clicked measure.
            ' GetType is compared exactly, so a subclass of ToolStripMenuItem is ignored too.
            If sender Is Nothing Then Exit Sub
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
            Dim mnu As System.Windows.Forms.ToolStripMenuItem = sender
            If mnu Is Nothing Then Exit Sub
            If mnu.Tag Is Nothing Then Exit Sub
            Try

                ' Select Case True takes the first branch whose exact Tag type matches. Both
                ' branches refuse a member that is not on a measure level, because the calculated
                ' member divides a measure value.
                Select Case True

                    ' A parser member already knows its level, hierarchy and table axis, so these
                    ' are copied directly.
                    Case mnu.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                        Dim squeryTableParserMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember = mnu.Tag
                        If squeryTableParserMember Is Nothing Then Exit Sub
                        If squeryTableParserMember.Level Is Nothing Then Exit Sub
                        If squeryTableParserMember.Level.IsMeasureLevel = False Then Exit Sub
                        ParentIterationCapInitUniqueName = squeryTableParserMember.UniqueName
                        ParentIterationCapCaption = squeryTableParserMember.Caption
                        ParentHeirarchy = squeryTableParserMember.Level.Heirarchy
                        TableAxisIndex = squeryTableParserMember.TableAxisIndex

                    ' An ADOMD member carries only its level name. The level is therefore resolved
                    ' through the selected cube to test IsMeasureLevel and to get the hierarchy,
                    ' and GetTableAxisIndex supplies the axis.
                    Case mnu.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        Dim sMember As Microsoft.AnalysisServices.AdomdClient.Member = mnu.Tag
                        If sMember Is Nothing Then Exit Sub
                        Dim sLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                        sLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(sMember.LevelName)
                        If sLevel Is Nothing Then Exit Sub
                        If sLevel.IsMeasureLevel = False Then Exit Sub

                        ParentIterationCapInitUniqueName = sMember.UniqueName
                        ParentIterationCapCaption = sMember.Caption

                        ParentHeirarchy = sLevel.Heirarchy
                        TableAxisIndex = GetTableAxisIndex(sMember)

                End Select


                Dim qQueryTableResult As QueryTableResult
                ' When the current result has table operations and a base MDX was stored for them
                ' under TableOperationsBaseMDX, the percentage query is built over a new result
                ' parsed from that base MDX, using the same cube and row and column hierarchies.
                If (QueryTableResult.TableOperationsList.Count > 0 AndAlso String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) = False) Then ' Additional Rows And Columns (Functions)
                    ' Here we don't need a special MDX query 
                    qQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"), QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                    ' The new result takes the display mode and the same TableOperationsList
                    ' object, so the Count check on it near the end still sees the operations.
                    qQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                    qQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList
                    Try
                        ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out,
                        ' so the measure list placed on the axis is built from the remaining
                        ' measures only. An exception in this loop is swallowed, and the measures
                        ' copied so far are kept.
                        For Each oQueryMeasure1 As QueryMeasure In Me.QueryTableResult.QueryMeasures
                            If (oQueryMeasure1.MeasureCaption.Contains(SUMA_STRING) OrElse oQueryMeasure1.MeasureCaption.Contains(AVG_STRING)) = False Then
                                qQueryTableResult.QueryMeasures.Add(oQueryMeasure1)
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                Else
                    ' Without table operations, or without a stored base MDX, the current result
                    ' object itself is used.
                    qQueryTableResult = QueryTableResult
                End If

                ' These checks run after the result is chosen but before any set or member name is
                ' requested. An unrecognized Tag or a failed level lookup therefore ends the
                ' command here.
                If ParentHeirarchy Is Nothing Then Exit Sub
                If ParentIterationCapInitUniqueName = "" Then Exit Sub
                If ParentIterationCapCaption = "" Then Exit Sub
                If TableAxisIndex = -1 Then Exit Sub

                Dim myIterationCapRowName As String = ""
                Dim myIterationCapRowPropertieName As String = ""
                Dim myIterationCapColumnName As String = ""
                Dim myIterationCapColumnPropertieName As String = ""

                ' Axis 0 is the column axis and axis 1 the row axis. Each axis gives its set
                ' expression without dimension properties and its DIMENSION PROPERTIES list
                ' separately. The set can then be wrapped in a named set and the properties
                ' re-attached to the new axis.
                If qQueryTableResult.QueryAxisObjects.Count > 0 Then
                    myIterationCapColumnName = qQueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                    myIterationCapColumnPropertieName &= qQueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If
                If qQueryTableResult.QueryAxisObjects.Count > 1 Then
                    myIterationCapRowName = qQueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                    myIterationCapRowPropertieName &= qQueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If
                ' A column axis is required, and without one the command ends. The row axis is
                ' optional, and when it is absent a different total set is chosen further down.
                If myIterationCapColumnName = "" Then Exit Sub

                Dim myIterationCapWith As String = ""
                Dim myIterationCapSet As New GarroTix.Strings.CPStrings

                Dim myIterationCapRowSet As String = ""
                Dim myIterationCapRowSetWith As String = ""
                Dim myIterationCapColumnSet As String = ""
                Dim myIterationCapColumnSetWith As String = ""

                ' The original row axis expression becomes a named set in the WITH clause, as
                ' SET|<name>|AS|'|<row expression>|'|. GetSetUniqueName gets the base name
                ' CubePlayerRowSet and the result, and an empty answer ends the command.
                If myIterationCapRowName <> "" Then
                    myIterationCapRowSet &= "CubePlayerRowSet"
                    myIterationCapRowSet = GetSetUniqueName(myIterationCapRowSet, qQueryTableResult)
                    If myIterationCapRowSet = "" Then Exit Sub
                    myIterationCapRowSetWith &= "SET|"
                    myIterationCapRowSetWith &= myIterationCapRowSet & "|"
                    myIterationCapRowSetWith &= "AS|"
                    myIterationCapRowSetWith &= "'|"
                    myIterationCapRowSetWith &= myIterationCapRowName & "|"
                    myIterationCapRowSetWith &= "'|"
                End If

                ' The column axis is always wrapped the same way, because its expression is known
                ' to be non-empty at this point.
                myIterationCapColumnSet &= "CubePlayerColumnSet"
                myIterationCapColumnSet = GetSetUniqueName(myIterationCapColumnSet, qQueryTableResult)
                If myIterationCapColumnSet = "" Then Exit Sub

                myIterationCapColumnSetWith &= "SET|"
                myIterationCapColumnSetWith &= myIterationCapColumnSet & "|"
                myIterationCapColumnSetWith &= "AS|"
                myIterationCapColumnSetWith &= "'|"
                myIterationCapColumnSetWith &= myIterationCapColumnName & "|"
                myIterationCapColumnSetWith &= "'|"

                ' myIterationCapSum becomes the tuple that locates the measure value for the
                ' current cell. In it the chosen measure takes the place of its own hierarchy, and
                ' every other hierarchy on the same axis contributes its CurrentMember. It is
                ' built here only when that axis has more than one entry.
                Dim myIterationCapSum As String = ""
                Select Case TableAxisIndex

                    Case TableAxisIndexEnum.ColumnsIndex

                        Dim sColumns As New GarroTix.Strings.CPStrings
                        qQueryTableResult.ExtractColumnDimensions(sColumns, True)

                        ' Example: column entries [Measures] and [Product] with [Measures].[Sales]
                        ' chosen give ([Measures].[Sales],[Product].CurrentMember). The comma goes
                        ' before every item after the first, whichever branch supplies the item.
                        If sColumns IsNot Nothing AndAlso sColumns.Count > 1 Then
                            Dim sColumnsModify As New GarroTix.Strings.CPStrings
                            For i As Integer = 0 To sColumns.Count - 1
                                If myIterationCapSum <> "" Then myIterationCapSum &= ","
                                If ParentHeirarchy.UniqueName.Equals(sColumns.Item(i)) = False Then
                                    myIterationCapSum &= String.Concat(sColumns.Item(i), ".CurrentMember")
                                    sColumnsModify.Add(sColumns.Item(i))
                                Else
                                    myIterationCapSum &= ParentIterationCapInitUniqueName
                                End If
                            Next
                            If myIterationCapSum <> "" Then myIterationCapSum = String.Concat("(", myIterationCapSum, ")")
                        End If

                    ' The same tuple construction is applied when the measure sits on the row
                    ' axis, using the row axis entries.
                    Case TableAxisIndexEnum.RowsIndex
                        Dim sRows As New GarroTix.Strings.CPStrings
                        qQueryTableResult.ExtractRowDimensions(sRows, True)

                        If sRows IsNot Nothing AndAlso sRows.Count > 1 Then
                            Dim sRowsModify As New GarroTix.Strings.CPStrings
                            For i As Integer = 0 To sRows.Count - 1
                                If myIterationCapSum <> "" Then myIterationCapSum &= ","
                                If ParentHeirarchy.UniqueName.Equals(sRows.Item(i)) = False Then
                                    myIterationCapSum &= String.Concat(sRows.Item(i), ".CurrentMember")
                                    sRowsModify.Add(sRows.Item(i))
                                Else
                                    myIterationCapSum &= ParentIterationCapInitUniqueName
                                End If
                            Next
                            If myIterationCapSum <> "" Then myIterationCapSum = String.Concat("(", myIterationCapSum, ")")
                        End If

                End Select

                ' With a single entry on the axis, or none, the tuple is just the measure in
                ' parentheses, e.g. ([Measures].[Sales]).
                If myIterationCapSum = "" Then

                    myIterationCapSum &= ParentIterationCapInitUniqueName
                    myIterationCapSum = String.Concat("(", myIterationCapSum, ")")

                End If

                ' In designer mode no query is built or run. The flag is cleared first, then the
                ' command name PercentInSeries, the measure unique name and the caption go to
                ' DesignerCommandClick. Exceptions are passed to GarroTix.Orion.Utility.E, and the
                ' handler exits either way.
                CheckForDesigner()
                If IsItDesigner Then
                    Try
                        IsItDesigner = False

                        DesignerCommandClick(sender, Nothing, "PercentInSeries", False, ParentIterationCapInitUniqueName, Nothing, "", ParentIterationCapCaption, Nothing, Nothing)
                    Catch ex As Exception
                        GarroTix.Orion.Utility.E(ex)
                    End Try
                    Exit Sub
                End If


                ' The formula divides the tuple value by the SUM of the measure over the total
                ' set. It yields NULL when that sum is 0, which avoids a division by zero, and
                ' also when the tuple value is 0. Example: tuple 25 and sum 200 give 0.125, shown
                ' as 12.5% through FORMAT_STRING='PERCENT'.
                If myIterationCapRowSet <> "" Then
                    ParentIterationCapSet &= "'|"
                    ParentIterationCapSet &= "IIF(SUM(TOTAL_SET_|,MEASURE_|)<>0,IIF(TUPLE_| = 0,NULL,TUPLE_| / SUM(TOTAL_SET_|,MEASURE_|)),NULL)"
                    ParentIterationCapSet &= "'|"
                    ParentIterationCapSet &= ",FORMAT_STRING='PERCENT'|"

                    ' With both axes present, the total set is the named set of the opposite axis.
                    ' A measure on columns is summed over the row set, and a measure on rows over
                    ' the column set, so each cell shows its share across the other axis.
                    Select Case TableAxisIndex

                        Case TableAxisIndexEnum.ColumnsIndex
                            ParentIterationCapSet = Replace(ParentIterationCapSet, "MEASURE_|", ParentIterationCapInitUniqueName)
                            ParentIterationCapSet = Replace(ParentIterationCapSet, "TOTAL_SET_|", myIterationCapRowSet)
                            ParentIterationCapSet = Replace(ParentIterationCapSet, "TUPLE_|", myIterationCapSum)

                        Case TableAxisIndexEnum.RowsIndex
                            ParentIterationCapSet = Replace(ParentIterationCapSet, "MEASURE_|", ParentIterationCapInitUniqueName)
                            ParentIterationCapSet = Replace(ParentIterationCapSet, "TOTAL_SET_|", myIterationCapColumnSet)
                            ParentIterationCapSet = Replace(ParentIterationCapSet, "TUPLE_|", myIterationCapSum)

                    End Select

                Else
                    ' Without a row axis, the total set is built from the column axis entries
                    ' other than the measure's hierarchy, written as
                    ' {h1.CurrentMember,h2.CurrentMember}. When the column axis has a single
                    ' entry, the replacement text for TOTAL_SET_| stays empty.
                    ParentIterationCapSet &= "'|"
                    ParentIterationCapSet &= "IIF(SUM(TOTAL_SET_|,MEASURE_|)<>0,IIF(TUPLE_| = 0,NULL,TUPLE_| / SUM(TOTAL_SET_|,MEASURE_|)),NULL)"
                    ParentIterationCapSet &= "'|"
                    ParentIterationCapSet &= ",FORMAT_STRING='PERCENT'|"

                    Dim myIterationCapRowSetModif As New GarroTix.Strings.CPStrings
                    Dim myIterationCapRowSetModifStr As String = ""
                    qQueryTableResult.ExtractColumnDimensions(myIterationCapRowSetModif, True)
                    If myIterationCapRowSetModif IsNot Nothing AndAlso myIterationCapRowSetModif.Count > 1 Then
                        Dim myIterationCapRowSetModifList As New GarroTix.Strings.CPStrings
                        For i As Integer = 0 To myIterationCapRowSetModif.Count - 1
                            If ParentHeirarchy.UniqueName.Equals(myIterationCapRowSetModif.Item(i)) = False Then
                                If myIterationCapRowSetModifStr <> "" Then myIterationCapRowSetModifStr &= ","
                                myIterationCapRowSetModifStr &= String.Concat(myIterationCapRowSetModif.Item(i), ".CurrentMember")
                                myIterationCapRowSetModifList.Add(myIterationCapRowSetModif.Item(i))
                            End If
                        Next
                        If myIterationCapRowSetModifStr <> "" Then myIterationCapRowSetModifStr = String.Concat("{", myIterationCapRowSetModifStr, "}")
                    End If

                    ParentIterationCapSet = Replace(ParentIterationCapSet, "MEASURE_|", ParentIterationCapInitUniqueName)
                    ParentIterationCapSet = Replace(ParentIterationCapSet, "TOTAL_SET_|", myIterationCapRowSetModifStr)
                    ParentIterationCapSet = Replace(ParentIterationCapSet, "TUPLE_|", myIterationCapSum)
                End If

                ' The caption gets " % Series" and is turned into a [Measures] member name through
                ' GetMemberUniqueName, and an empty answer ends the command. From here on this
                ' variable holds that member name, not the display caption.
                ParentIterationCapCaption &= " % Series"

                ParentIterationCapCaption = GetMemberUniqueName("[Measures]", ParentIterationCapCaption, qQueryTableResult)

                If ParentIterationCapCaption = "" Then Exit Sub

                ' Completes the WITH member definition as
                ' MEMBER|<name>|AS|'|<formula>|'|,FORMAT_STRING='PERCENT'|.
                ParentIterationCapSet = String.Concat("MEMBER|", ParentIterationCapCaption, "|AS|", ParentIterationCapSet)

                ' sStDevWith lists the result's measures in order, with the new member inserted
                ' right after the chosen measure. For example, measures A, B, C with B chosen give
                ' A,|B,|<new member>,|C. This list takes the measure hierarchy's place on the
                ' measure's axis.
                Dim sStDevWith As String = ""
                For Each oQueryMeasure As QueryMeasure In qQueryTableResult.QueryMeasures
                    If sStDevWith <> "" Then sStDevWith &= ",|"
                    sStDevWith &= oQueryMeasure.MeasureName
                    If oQueryMeasure.MeasureName.Equals(ParentIterationCapInitUniqueName) Then
                        sStDevWith &= ",|"
                        sStDevWith &= ParentIterationCapCaption
                    End If
                Next

                Dim mySetRow As String = ""
                Dim mySetAllCol As String = ""

                ' mySetRow goes ON AXIS(0) and mySetAllCol ON AXIS(1). The axis that does not hold
                ' the measure reuses its named set. The axis that holds it is rebuilt with the
                ' measure list in the position of the measure hierarchy.
                Select Case TableAxisIndex

                    Case TableAxisIndexEnum.ColumnsIndex

                        ' For a column measure, the row axis keeps NON EMPTY only if the original
                        ' row axis had it, followed by the row named set and the row dimension
                        ' properties.
                        If myIterationCapRowName <> "" Then

                            mySetAllCol = ""
                            If qQueryTableResult.IsNonEmptyDefinedOnRow Then mySetAllCol &= "NON EMPTY|"
                            mySetAllCol &= myIterationCapRowSet

                            If myIterationCapRowPropertieName <> "" Then
                                mySetAllCol &= "DIMENSION PROPERTIES|"
                                mySetAllCol &= myIterationCapRowPropertieName & "|"
                            End If

                        End If

                        If myIterationCapColumnName <> "" AndAlso sStDevWith <> "" Then

                            Dim myColumnsAxisList As New GarroTix.Strings.CPStrings
                            qQueryTableResult.ExtractColumnDimensions(myColumnsAxisList, True)

                            mySetRow = ""
                            ' The column axis is rebuilt from its entry list, and the shape
                            ' depends on how many entries it has. Each non-measure entry is
                            ' written as the text GetExtractString returns for it.
                            If myColumnsAxisList IsNot Nothing AndAlso myColumnsAxisList.Count > 0 Then

                                If qQueryTableResult.IsNonEmptyDefinedOnColumn Then mySetRow &= "NON EMPTY|"

                                Select Case myColumnsAxisList.Count
                                    ' With one entry, the axis is just the measure list in braces.
                                    Case 1
                                        mySetRow &= "{|"
                                        mySetRow &= String.Concat(sStDevWith, "|")
                                        mySetRow &= "}|"
                                    ' With two entries, the loop sets i to the position of the
                                    ' measure hierarchy, and leaves i equal to Count when there is
                                    ' no match. For i = 0 the measure list comes first and is
                                    ' crossed with the last entry; any other i crosses the first
                                    ' entry with the measure list.
                                    Case 2
                                        mySetRow &= "CrossJoin|"
                                        mySetRow &= "(|"

                                        Dim i As Integer
                                        For i = 0 To myColumnsAxisList.Count - 1
                                            If myColumnsAxisList.Item(i).Equals(ParentHeirarchy.UniqueName) Then Exit For
                                        Next
                                        If i = 0 Then
                                            mySetRow &= "{|"
                                            mySetRow &= String.Concat(sStDevWith, "|")
                                            mySetRow &= "}|"
                                            mySetRow &= ",|"
                                            mySetRow &= qQueryTableResult.QueryAxisObjects(0).GetExtractString(myColumnsAxisList.Item(myColumnsAxisList.Count - 1))
                                        Else
                                            mySetRow &= qQueryTableResult.QueryAxisObjects(0).GetExtractString(myColumnsAxisList.Item(0))
                                            mySetRow &= ",|"
                                            mySetRow &= "{|"
                                            mySetRow &= String.Concat(sStDevWith, "|")
                                            mySetRow &= "}|"
                                        End If
                                        mySetRow &= ")|"
                                    ' With three or more entries, the measure list keeps the
                                    ' measure hierarchy's position. For i = 0 it is crossed with
                                    ' one extract string for entries 1 to n-1 joined by commas;
                                    ' for i = n-1, the extract string for entries 0 to n-2 is
                                    ' crossed with it.
                                    Case Is > 2
                                        Dim i As Integer
                                        For i = 0 To myColumnsAxisList.Count - 1
                                            If myColumnsAxisList.Item(i).Equals(ParentHeirarchy.UniqueName) Then Exit For
                                        Next
                                        Dim mySelectList As String = ""
                                        Select Case True

                                            Case i = 0

                                                mySetRow &= "CrossJoin|"
                                                mySetRow &= "(|"
                                                mySetRow &= "{|"
                                                mySetRow &= String.Concat(sStDevWith, "|")
                                                mySetRow &= "}|"
                                                mySetRow &= ",|"

                                                For j As Integer = 1 To myColumnsAxisList.Count - 1
                                                    If mySelectList <> "" Then mySelectList &= ","
                                                    mySelectList &= myColumnsAxisList.Item(j)
                                                Next

                                                mySetRow &= qQueryTableResult.QueryAxisObjects(0).GetExtractString(mySelectList)
                                                mySetRow &= ")|"

                                            Case i = myColumnsAxisList.Count - 1

                                                mySetRow &= "CrossJoin|"
                                                mySetRow &= "(|"
                                                For j As Integer = 0 To myColumnsAxisList.Count - 2
                                                    If mySelectList <> "" Then mySelectList &= ","
                                                    mySelectList &= myColumnsAxisList.Item(j)
                                                Next
                                                mySetRow &= qQueryTableResult.QueryAxisObjects(0).GetExtractString(mySelectList)

                                                mySetRow &= ",|"
                                                mySetRow &= "{|"
                                                mySetRow &= String.Concat(sStDevWith, "|")
                                                mySetRow &= "}|"


                                                mySetRow &= ")|"

                                            ' For a middle position, or no match (i = Count),
                                            ' nested CrossJoins are built pairwise. tempList
                                            ' crosses entry 0 with entry 1, or with the measure
                                            ' list when i = 1. One further CrossJoin then wraps
                                            ' the result for each later entry, and the measure
                                            ' list is used at the matching entry.
                                            Case Else

                                                Dim tempList As String = ""
                                                tempList &= "CrossJoin|"
                                                tempList &= "(|"
                                                tempList &= qQueryTableResult.QueryAxisObjects(0).GetExtractString(myColumnsAxisList.Item(0))
                                                tempList &= ",|"
                                                If i = 1 Then
                                                    tempList &= "{|"
                                                    tempList &= String.Concat(sStDevWith, "|")
                                                    tempList &= "}|"
                                                Else
                                                    tempList &= qQueryTableResult.QueryAxisObjects(0).GetExtractString(myColumnsAxisList.Item(1))
                                                End If
                                                tempList &= ")|"

                                                If (myColumnsAxisList.Count - 3) >= 0 Then

                                                    ' The opening prefixes are written first, one per
                                                    ' entry from index 2, so the brackets balance.
                                                    ' Example with four entries and i = 2:
                                                    ' CrossJoin|(|CrossJoin|(|CrossJoin|(|E0,|E1)|,|{measures}|)|,|E3|)|,
                                                    ' where E0, E1, E3 are extract strings.
                                                    For j As Integer = 2 To myColumnsAxisList.Count - 1
                                                        mySetRow &= "CrossJoin|"
                                                        mySetRow &= "(|"
                                                    Next

                                                    mySetRow &= tempList

                                                    For j As Integer = 2 To myColumnsAxisList.Count - 1

                                                        mySelectList = myColumnsAxisList.Item(j)

                                                        mySetRow &= ",|"

                                                        If mySelectList.Equals(ParentHeirarchy.UniqueName) Then
                                                            mySetRow &= "{|"
                                                            mySetRow &= String.Concat(sStDevWith, "|")
                                                            mySetRow &= "}|"
                                                        Else
                                                            mySetRow &= qQueryTableResult.QueryAxisObjects(0).GetExtractString(mySelectList)
                                                        End If
                                                        mySetRow &= ")|"
                                                    Next
                                                End If
                                        End Select

                                End Select

                                ' Adding Dimension Properties
                                If mySetRow <> "" AndAlso myIterationCapColumnPropertieName <> "" Then
                                    ' Dimension properties follow the rebuilt axis expression and
                                    ' are added only when a set was produced.
                                    mySetRow &= "DIMENSION PROPERTIES|"
                                    mySetRow &= String.Concat(myIterationCapColumnPropertieName, "|")
                                End If

                            End If

                        End If

                    ' For a row measure the roles mirror the column case. The column axis reuses
                    ' its named set, and the row axis is rebuilt from the row entries through
                    ' QueryAxisObjects(1), following the same one, two and three-or-more entry
                    ' rules.
                    Case TableAxisIndexEnum.RowsIndex

                        If myIterationCapColumnName <> "" Then
                            mySetRow = ""
                            ' NON EMPTY is copied from the original column axis only.
                            If qQueryTableResult.IsNonEmptyDefinedOnColumn Then mySetRow &= "NON EMPTY|"
                            mySetRow &= myIterationCapColumnSet

                            If myIterationCapColumnPropertieName <> "" Then
                                mySetRow &= "DIMENSION PROPERTIES|"
                                mySetRow &= myIterationCapColumnPropertieName & "|"
                            End If
                        End If

                        ' mySetAllCol is filled only in this branch, so without row entries or
                        ' measures the query has no AXIS(1).
                        If myIterationCapRowName <> "" AndAlso sStDevWith <> "" Then

                            Dim myRowsAxisList As New GarroTix.Strings.CPStrings

                            qQueryTableResult.ExtractRowDimensions(myRowsAxisList, True)

                            mySetAllCol = ""
                            If myRowsAxisList IsNot Nothing AndAlso myRowsAxisList.Count > 0 Then

                                ' NON EMPTY is copied from the original row axis only.
                                If qQueryTableResult.IsNonEmptyDefinedOnRow Then mySetAllCol &= "NON EMPTY|"

                                Select Case myRowsAxisList.Count
                                    Case 1
                                        mySetAllCol &= "{|"
                                        mySetAllCol &= String.Concat(sStDevWith, "|")
                                        mySetAllCol &= "}|"
                                    Case 2
                                        mySetAllCol &= "CrossJoin|"
                                        mySetAllCol &= "(|"

                                        Dim i As Integer
                                        For i = 0 To myRowsAxisList.Count - 1
                                            If myRowsAxisList.Item(i).Equals(ParentHeirarchy.UniqueName) Then Exit For
                                        Next
                                        If i = 0 Then
                                            mySetAllCol &= "{|"
                                            mySetAllCol &= String.Concat(sStDevWith, "|")
                                            mySetAllCol &= "}|"
                                            mySetAllCol &= ",|"
                                            mySetAllCol &= qQueryTableResult.QueryAxisObjects(1).GetExtractString(myRowsAxisList.Item(myRowsAxisList.Count - 1))
                                        Else
                                            mySetAllCol &= qQueryTableResult.QueryAxisObjects(1).GetExtractString(myRowsAxisList.Item(0))
                                            mySetAllCol &= ",|"
                                            mySetAllCol &= "{|"
                                            mySetAllCol &= String.Concat(sStDevWith, "|")
                                            mySetAllCol &= "}|"
                                        End If
                                        mySetAllCol &= ")|"
                                    Case Is > 2
                                        Dim i As Integer
                                        For i = 0 To myRowsAxisList.Count - 1
                                            If myRowsAxisList.Item(i).Equals(ParentHeirarchy.UniqueName) Then Exit For
                                        Next

                                        Dim mySelectList As String = ""
                                        Select Case True

                                            Case i = 0

                                                mySetAllCol &= "CrossJoin|"
                                                mySetAllCol &= "(|"
                                                mySetAllCol &= "{|"
                                                mySetAllCol &= String.Concat(sStDevWith, "|")
                                                mySetAllCol &= "}|"
                                                mySetAllCol &= ",|"

                                                For j As Integer = 1 To myRowsAxisList.Count - 1
                                                    If mySelectList <> "" Then mySelectList &= ","
                                                    mySelectList &= myRowsAxisList.Item(j)
                                                Next

                                                mySetAllCol &= qQueryTableResult.QueryAxisObjects(1).GetExtractString(mySelectList)
                                                mySetAllCol &= ")|"

                                            Case i = myRowsAxisList.Count - 1

                                                mySetAllCol &= "CrossJoin|"
                                                mySetAllCol &= "(|"
                                                For j As Integer = 0 To myRowsAxisList.Count - 2
                                                    If mySelectList <> "" Then mySelectList &= ","
                                                    mySelectList &= myRowsAxisList.Item(j)
                                                Next
                                                mySetAllCol &= qQueryTableResult.QueryAxisObjects(1).GetExtractString(mySelectList)

                                                mySetAllCol &= ",|"
                                                mySetAllCol &= "{|"
                                                mySetAllCol &= String.Concat(sStDevWith, "|")
                                                mySetAllCol &= "}|"

                                                mySetAllCol &= ")|"

                                            Case Else
                                                Dim tempList As String = ""
                                                tempList &= "CrossJoin|"
                                                tempList &= "(|"
                                                tempList &= qQueryTableResult.QueryAxisObjects(1).GetExtractString(myRowsAxisList.Item(0))
                                                tempList &= ",|"
                                                If i = 1 Then
                                                    tempList &= "{|"
                                                    tempList &= String.Concat(sStDevWith, "|")
                                                    tempList &= "}|"
                                                Else
                                                    tempList &= qQueryTableResult.QueryAxisObjects(1).GetExtractString(myRowsAxisList.Item(1))
                                                End If
                                                tempList &= ")|"

                                                If (myRowsAxisList.Count - 3) >= 0 Then

                                                    For j As Integer = 2 To myRowsAxisList.Count - 1
                                                        mySetAllCol &= "CrossJoin|"
                                                        mySetAllCol &= "(|"
                                                    Next

                                                    mySetAllCol &= tempList

                                                    For j As Integer = 2 To myRowsAxisList.Count - 1

                                                        mySelectList = myRowsAxisList.Item(j)

                                                        mySetAllCol &= ",|"

                                                        If mySelectList.Equals(ParentHeirarchy.UniqueName) Then
                                                            mySetAllCol &= "{|"
                                                            mySetAllCol &= String.Concat(sStDevWith, "|")
                                                            mySetAllCol &= "}|"
                                                        Else
                                                            mySetAllCol &= qQueryTableResult.QueryAxisObjects(1).GetExtractString(mySelectList)
                                                        End If
                                                        mySetAllCol &= ")|"
                                                    Next
                                                End If
                                        End Select

                                End Select

                                ' Adding Dimension Properties
                                If mySetAllCol <> "" AndAlso myIterationCapRowPropertieName <> "" Then
                                    mySetAllCol &= "DIMENSION PROPERTIES|"
                                    mySetAllCol &= String.Concat(myIterationCapRowPropertieName, "|")
                                End If

                            End If

                        End If

                End Select

                ' Without an AXIS(0) set no query can be formed, so the command ends. AXIS(1) is
                ' optional.
                If mySetRow = "" Then Exit Sub

                ' The WITH part goes in this order: the original WITH clause, the row named set,
                ' the column named set, myIterationCapWith, then the new calculated member.
                ' Whichever part comes first writes the WITH| keyword, and it is written only
                ' once.
                Dim mySelect As String = ""
                If qQueryTableResult.WithClause <> "" Then mySelect &= String.Concat("WITH|", qQueryTableResult.WithClause, "|")
                If myIterationCapRowSetWith <> "" Then
                    If mySelect = "" Then mySelect &= "WITH|"
                    mySelect &= String.Concat(myIterationCapRowSetWith, "|")
                End If

                If myIterationCapColumnSetWith <> "" Then
                    If mySelect = "" Then mySelect &= "WITH|"
                    mySelect &= String.Concat(myIterationCapColumnSetWith, "|")
                End If
                If myIterationCapWith <> "" Then
                    If mySelect = "" Then mySelect &= "WITH|"
                    mySelect &= String.Concat(myIterationCapWith, "|")
                End If

                If ParentIterationCapSet <> "" Then
                    If mySelect = "" Then mySelect &= "WITH|"
                    mySelect &= ParentIterationCapSet
                    mySelect &= "|"
                End If

                ' GetWithMdx receives the whole pipe-separated WITH part before SELECT is appended
                ' to it.
                If mySelect <> "" Then mySelect = GetWithMdx(mySelect)
                mySelect &= "SELECT|"
                mySelect &= String.Concat(mySetRow, "|")
                mySelect &= "ON AXIS(0)|"

                If mySetAllCol <> "" Then
                    mySelect &= ",|"
                    mySelect &= String.Concat(mySetAllCol, "|")
                    mySelect &= "ON AXIS(1)|"
                End If

                ' FROM reuses the original cube name, and the original WHERE clause carries over
                ' the same slicer.
                mySelect &= "FROM|"
                mySelect &= String.Concat(qQueryTableResult.CubeName, "|")

                If qQueryTableResult.WhereClause <> "" Then
                    mySelect &= String.Concat("WHERE|", qQueryTableResult.WhereClause)
                End If

                ' CELL PROPERTIES is appended after OptimizeMdxCommand, separated by blank lines,
                ' so that call sees only the SELECT statement.
                mySelect = CommonRoutines.OptimizeMdxCommand(mySelect)
                If qQueryTableResult.CellPropertiesClause <> "" Then
                    mySelect &= String.Concat(vbCrLf, vbCrLf, "CELL PROPERTIES", vbCrLf, qQueryTableResult.CellPropertiesClause)
                End If

                ' The previous internal query entry is replaced by one of type
                ' MeasureLevelPercentInSeries before the query runs. An exception after this point
                ' is reported by the outer Catch and leaves the new entry in place.
                If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.MeasureLevelPercentInSeries)

                ' ShortName strips the [Measures] prefix, dots and brackets from the measure
                ' unique name, e.g. [Measures].[Sales Amount] becomes Sales Amount. FriendlyName
                ' then wraps it as <localized title>(Sales Amount).
                mvarQueryInternalBase.ShortName = Replace(ParentIterationCapInitUniqueName, "[Measures]", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
                mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
                mvarQueryInternalBase.ItemUniqueName = ParentIterationCapInitUniqueName
                mvarQueryInternalBase.FriendlyName = String.Concat(My.Resources.CubePlayerLocalization.MEASURE_PERCENT_IN_SERIES_CALCULATIONS, "(", mvarQueryInternalBase.ShortName, ")")


                ' When TestingMod_SumAndAverage is set and table operations are active, the new
                ' query is stored in the style setting and in the field as the base MDX that the
                ' check near the top reads. AdditionalRowsAndColumnsCalculation then returns the
                ' text that actually runs.
                If TestingMod_SumAndAverage Then
                    If qQueryTableResult.TableOperationsList.Count > 0 Then ' Additional Rows And Columns (Functions)
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", mySelect)
                        TableOperationsBaseMDX = mySelect
                        mySelect = AdditionalRowsAndColumnsCalculation(sender, e, qQueryTableResult, mySelect)
                    End If
                End If 'TestingMod_SumAndAverage

                ' No query runs when the final text is empty.
                If mySelect <> "" Then ExecuteInternalQuery(mySelect, False)

            Catch ex As Exception
                ' An exception raised while building or running the query is passed to
                ' GarroTix.Orion.Utility.E and does not propagate to the menu.
                GarroTix.Orion.Utility.E(ex)
            End Try

        End Sub
#End Region

#End Region

    End Class

End Namespace
