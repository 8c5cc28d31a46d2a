' Builds and runs an MDX query that places three calculated measures beside one measure of the
' results table, comparing each cell with the previous member of a chosen hierarchy. The handler
' reads the clicked menu item and its owner's tag to find the measure, its axis and the hierarchy
' to compare across. It then assembles a WITH clause (a named set extracted from the query axis
' plus three calculated members) and rebuilds both axis sets with the new measures inserted after
' the chosen one. FROM, WHERE and CELL PROPERTIES come from the current result. The query is
' stored as a new history entry in mvarQueryInternalBase and run through ExecuteInternalQuery;
' when table operations are active, a stored base MDX is read first and written back at the end.
#Region "Imports Statements"
Imports GarroTix.My.Resources.CubePlayerLocalization
Imports System.Windows.Forms
Imports GarroTix.Controls.Dialogs
Imports GarroTix.Data
Imports GarroTix.Expressions
Imports GarroTix.Strings
Imports GarroTix.Utilities
Imports System.Drawing
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Preview
Imports C1.Win.C1Chart
Imports GarroTix.Common.Tooltips
Imports GarroTix.Strings.StringsHelper
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdParser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
#End Region

Namespace Controls.MSOlap80.InteropAdomd
  Partial Public Class CubePlayerResultsTableSource
    Inherits CubePlayerTableSource

    ''' <summary>
    ''' Adds three calculated measures beside the chosen measure (difference, percentage change and
    ''' ratio against the previous member of the hierarchy in the menu item's Tag), rebuilds the
    ''' query and runs it as a new history step. Any exception ends the handler and shows its
    ''' message to the user.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnMeasureDifference(ByVal sender As Object, ByVal e As System.EventArgs)
      ' Declared outside the Try so the calculated-member texts built below share one scope with
      ' the whole handler; each starts empty and is grown by concatenation.
      Dim DifferenceMeasureMDX As String = ""
      Dim DifferenceHierarchyUniqueName As String = ""
      Dim AdditionalWithClause As String = ""
      Dim DifferenceHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
      Dim DifferenceColumnMdx3 As String = ""
      Try
        If sender Is Nothing Then Exit Sub
        ' The test uses the exact runtime type, so a class derived from ToolStripMenuItem is
        ' rejected here and the handler does nothing.
        If sender.GetType() IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim menuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If menuItem Is Nothing Then Exit Sub
        If menuItem.Tag Is Nothing Then Exit Sub
        ' The menu item's Tag must be exactly a Heirarchy; this is the hierarchy whose previous
        ' member each new measure compares against, not the hierarchy of the measure itself.
        If menuItem.Tag.GetType() IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then Exit Sub
        If menuItem.OwnerItem Is Nothing Then Exit Sub
        If menuItem.OwnerItem.Tag Is Nothing Then Exit Sub
        Dim ItemUniqueName As String = ""
        Dim ItemCaption As String = ""
        Dim ItemTableAxisIndex As TableAxisIndexEnum = TableAxisIndexEnum.AxisIndexUndefined
        Dim DifferenceSetCaption As String = ""
        Dim DifferenceMeasureCaption As String = ""
        Dim DifferencePercentCaption As String = ""
        Dim CustomExpressionMDX As String = ""
        Dim DifferencePercentageIndexCaption As String = ""
        Dim DifferencePercentageIndexMDX As String = ""
        ' Select Case True runs the first Case whose condition is True. If the owner's tag is
        ' neither type, no Case runs, the Item variables keep their defaults, and the checks after
        ' the result setup end the handler.
        Select Case True
          Case menuItem.OwnerItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
            Dim MyQueryTableParserMember As QueryTableParserMember = CType(menuItem.OwnerItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
            If MyQueryTableParserMember Is Nothing Then Exit Sub
            If MyQueryTableParserMember.Level Is Nothing Then Exit Sub
            ' Only measures can be compared, so a member of any other level ends the handler.
            If Not MyQueryTableParserMember.Level.IsMeasureLevel Then Exit Sub
            ItemUniqueName = MyQueryTableParserMember.UniqueName
            ItemCaption = MyQueryTableParserMember.Caption
            DifferenceHierarchy = MyQueryTableParserMember.Level.Heirarchy
            ' TableAxisIndex tells whether the measure sits on the column or the row axis, and
            ' that choice decides which axis the named set is extracted from and which axis set is
            ' rebuilt below.
            ItemTableAxisIndex = MyQueryTableParserMember.TableAxisIndex
          Case menuItem.OwnerItem.Tag.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
            Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(menuItem.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
            If MyMember Is Nothing Then Exit Sub
            Dim Level As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
            ' An ADOMD Member carries only its level name, so the level is resolved by unique name
            ' in the selected cube to learn whether it is a measure level and which hierarchy it
            ' belongs to.
            Level = QueryTableResult.SelectedCube.LevelFromUniqueName(MyMember.LevelName)
            If Level Is Nothing Then Exit Sub
            If Not Level.IsMeasureLevel Then Exit Sub
            ItemUniqueName = MyMember.UniqueName
            ItemCaption = MyMember.Caption
            DifferenceHierarchy = Level.Heirarchy
            ItemTableAxisIndex = GetTableAxisIndex(MyMember)
        End Select
        Dim currentQueryTableResult As QueryTableResult
        ' When table operations are active and a base MDX was saved in the table style, work
        ' starts from a fresh result built on that base rather than on the displayed result, with
        ' its display mode and operations list carried over.
        If (Me.QueryTableResult.TableOperationsList.Count > 0) AndAlso (Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
          Dim mdx As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
          currentQueryTableResult = New QueryTableResult(Me.QueryTableResult.SelectedCube, mdx, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
          currentQueryTableResult.DisplayMode = Me.QueryTableResult.DisplayMode
          currentQueryTableResult.TableOperationsList = Me.QueryTableResult.TableOperationsList
          ' An exception while copying measures is caught here, so the outer handler keeps going
          ' with whatever measures were copied before it.
          Try
            For Each measureItem As QueryMeasure In Me.QueryTableResult.QueryMeasures
              ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out of the
              ' copy; all others are added in their original order.
              If measureItem.MeasureCaption.Contains(SUMA_STRING) OrElse
                 measureItem.MeasureCaption.Contains(AVG_STRING) Then
              Else
                currentQueryTableResult.QueryMeasures.Add(measureItem)
              End If
            Next
          Catch ex As Exception

          End Try
        Else
          ' Without table operations or a stored base, the displayed result is used directly and
          ' nothing is copied.
          currentQueryTableResult = Me.QueryTableResult
        End If

        ' These checks run after the result setup so that any case the owner-tag Select did not
        ' fill ends the handler here.
        If DifferenceHierarchy Is Nothing Then Exit Sub
        If ItemUniqueName = "" Then Exit Sub
        If ItemCaption = "" Then Exit Sub
        If ItemTableAxisIndex = TableAxisIndexEnum.AxisIndexUndefined Then Exit Sub
        DifferenceHierarchyUniqueName = ""
        ' The unique name of the hierarchy to compare across is substituted for DIMENSION_| in the
        ' three templates and is passed to Extract to form the named set.
        DifferenceHierarchyUniqueName = CType(menuItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
        CustomExpressionMDX = ""
        DifferenceSetCaption = ""
        ' The named set takes that hierarchy's members from the axis holding the measure: Axis(0)
        ' when the measure is on columns, Axis(1) when it is on rows. Rank over this set gives
        ' each member's position, which the three members use to find the previous member.
        Select Case ItemTableAxisIndex
          Case TableAxisIndexEnum.Column
            DifferenceSetCaption += "CubePlayerColumnDifferenceSet"
            ' GetSetUniqueName receives the base name and the working result; an empty answer ends
            ' the handler without running a query.
            DifferenceSetCaption = GetSetUniqueName(DifferenceSetCaption, currentQueryTableResult)
            If DifferenceSetCaption = "" Then Exit Sub
            ' The set definition is built as "|"-separated tokens, giving SET name AS
            ' 'Extract(...)'.
            CustomExpressionMDX += "SET|"
            CustomExpressionMDX += DifferenceSetCaption + "|"
            CustomExpressionMDX += "AS|"
            CustomExpressionMDX += "'|"
            CustomExpressionMDX += "Extract ( Axis(0) , " + DifferenceHierarchyUniqueName + ")|"
            CustomExpressionMDX += "'|"
          Case TableAxisIndexEnum.Row
            DifferenceSetCaption += "CubePlayerRowDifferenceSet"
            DifferenceSetCaption = GetSetUniqueName(DifferenceSetCaption, currentQueryTableResult)
            If DifferenceSetCaption = "" Then Exit Sub
            CustomExpressionMDX += "SET|"
            CustomExpressionMDX += DifferenceSetCaption + "|"
            CustomExpressionMDX += "AS|"
            CustomExpressionMDX += "'|"
            CustomExpressionMDX += "Extract ( Axis(1) , " + DifferenceHierarchyUniqueName + ")|"
            CustomExpressionMDX += "'|"
        End Select
        DifferenceMeasureMDX += "'|"
        ' Rank is 1-based and Item is 0-based, so Item(Rank-1) is the current member and
        ' Item(Rank-2) the one before it. For a member at rank 3, Item(2) is the member itself and
        ' Item(1) its predecessor, so the result is the current value minus the previous value.
        DifferenceMeasureMDX += "(SET_|.Item(Rank ((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|)|"
        DifferenceMeasureMDX += "-|"
        DifferenceMeasureMDX += "(SET_|.Item(Rank ((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)|"
        DifferenceMeasureMDX += "'|"
        ' MEASURE_| is replaced right away; DIMENSION_| and SET_| are replaced only after the
        ' caption has been made unique and checked.
        DifferenceMeasureMDX = Replace(DifferenceMeasureMDX, "MEASURE_|", ItemUniqueName)
        DifferenceMeasureCaption = ItemCaption
        DifferenceMeasureCaption += " Diff-S"
        ' The caption is the source caption plus " Diff-S", made unique among [Measures] by
        ' GetMemberUniqueName; that result is both the member's name and the entry inserted into
        ' the axis list.
        DifferenceMeasureCaption = GetMemberUniqueName("[Measures]", DifferenceMeasureCaption, currentQueryTableResult)
        If DifferenceMeasureCaption = "" Then Exit Sub
        If DifferenceHierarchyUniqueName = "" Then Exit Sub
        DifferenceMeasureMDX = Replace(DifferenceMeasureMDX, "DIMENSION_|", DifferenceHierarchyUniqueName)
        DifferenceMeasureMDX = Replace(DifferenceMeasureMDX, "SET_|", DifferenceSetCaption)
        ' The prefix turns the quoted expression into MEMBER name AS '...', ready to join the WITH
        ' clause.
        DifferenceMeasureMDX = "MEMBER|" + DifferenceMeasureCaption + "|AS|" + DifferenceMeasureMDX

        ' Only on AnalysisServer cubes does the difference reuse the source measure's format
        ' string, so it displays like the measure it comes from; a measure that is not found or
        ' has no format string adds nothing.
        If currentQueryTableResult.SelectedCube.ServerType = OlapServerType.AnalysisServer Then
          Dim selectedMeasure As QueryMeasure = Nothing
          selectedMeasure = currentQueryTableResult.QueryMeasures.Item(ItemUniqueName)
          If Not selectedMeasure Is Nothing Then
            If Not selectedMeasure.FormatStringToUse = "" Then
              DifferenceMeasureMDX = DifferenceMeasureMDX + "|,FORMAT_STRING= '" + selectedMeasure.FormatStringToUse + "'"
            End If
          End If
        End If
        DifferencePercentageIndexMDX += "'|"
        ' Diff-% divides current by previous and subtracts 1, giving NULL when the previous value
        ' is 0. With 120 against 100 the value is 0.2, shown as 20% through the PERCENT format.
        DifferencePercentageIndexMDX += "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0,NULL,|"
        DifferencePercentageIndexMDX += "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) / |"
        DifferencePercentageIndexMDX += "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)-1)))|"
        DifferencePercentageIndexMDX += "'|"
        DifferencePercentageIndexMDX += ",FORMAT_STRING='PERCENT'|"
        DifferencePercentageIndexMDX = Replace(DifferencePercentageIndexMDX, "MEASURE_|", ItemUniqueName)
        DifferencePercentageIndexCaption = ItemCaption
        DifferencePercentageIndexCaption += " Diff-%"
        ' The " Diff-%" caption is made unique the same way; an empty result ends the handler
        ' before any query runs.
        DifferencePercentageIndexCaption = GetMemberUniqueName("[Measures]", DifferencePercentageIndexCaption, currentQueryTableResult)
        If DifferencePercentageIndexCaption = "" Then Exit Sub
        DifferencePercentageIndexMDX = Replace(DifferencePercentageIndexMDX, "DIMENSION_|", DifferenceHierarchyUniqueName)
        DifferencePercentageIndexMDX = Replace(DifferencePercentageIndexMDX, "SET_|", DifferenceSetCaption)
        DifferencePercentageIndexMDX = "MEMBER|" + DifferencePercentageIndexCaption + "|AS|" + DifferencePercentageIndexMDX

        DifferenceColumnMdx3 += "'|"
        ' Diff-I is the plain ratio of current to previous, with the same NULL guard. With 120
        ' against 100 it yields 1.2, shown as 1.20 through #,0.00.
        DifferenceColumnMdx3 += "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0,NULL,|"
        DifferenceColumnMdx3 += "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|)/|"
        DifferenceColumnMdx3 += "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|))))|"
        DifferenceColumnMdx3 += "'|"
        DifferenceColumnMdx3 += ",FORMAT_STRING='#,0.00'|"
        DifferenceColumnMdx3 = Replace(DifferenceColumnMdx3, "MEASURE_|", ItemUniqueName)
        DifferencePercentCaption = ItemCaption
        DifferencePercentCaption += " Diff-I"
        DifferencePercentCaption = GetMemberUniqueName("[Measures]", DifferencePercentCaption, currentQueryTableResult)
        If DifferencePercentCaption = "" Then Exit Sub
        DifferenceColumnMdx3 = Replace(DifferenceColumnMdx3, "DIMENSION_|", DifferenceHierarchyUniqueName)
        DifferenceColumnMdx3 = Replace(DifferenceColumnMdx3, "SET_|", DifferenceSetCaption)
        DifferenceColumnMdx3 = "MEMBER|" + DifferencePercentCaption + "|AS|" + DifferenceColumnMdx3

        ' The three members are joined in a fixed order: difference, percentage, index. This order
        ' matches where their names are inserted into the axis list below.
        AdditionalWithClause = DifferenceMeasureMDX + "|"
        AdditionalWithClause = AdditionalWithClause + DifferencePercentageIndexMDX + "|"
        AdditionalWithClause = AdditionalWithClause + DifferenceColumnMdx3 + "|"
        Dim ColumnDimensionRows As String = ""
        Dim ColumnDimensionColumns As String = ""
        Dim ColumnSlicerMdx As String = ""
        Dim ColumnQueryMDX As String = ""
        Dim ColumnIdentityMdx As String = ""
        Dim RowIdentityMdx As String = ""
        Dim SortClause As String = ""
        Dim DimensionProperties As New CPStrings()
        ' Axis object 0 feeds ColumnDimensionRows and axis object 1 feeds ColumnDimensionColumns,
        ' as the SELECT below places them. The set text is kept apart from its property list so
        ' DIMENSION PROPERTIES can be re-added after the rebuilt set.
        If currentQueryTableResult.QueryAxisObjects.Count > 0 Then
          ColumnDimensionRows = currentQueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
          ColumnIdentityMdx += currentQueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
        End If
        If currentQueryTableResult.QueryAxisObjects.Count > 1 Then
          ColumnDimensionColumns = currentQueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
          RowIdentityMdx += currentQueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
        End If
        Dim ShowedQueryMeasuresString As String = ""
        ' The measure list keeps the query's order and inserts the three new names right after the
        ' chosen measure. With measures A, B, C and B chosen, it reads A, B, B Diff-S, B Diff-%, B
        ' Diff-I, C; if the chosen measure is not in the list, no new name is added.
        For Each measureItem As QueryMeasure In currentQueryTableResult.QueryMeasures
          If Not ShowedQueryMeasuresString = "" Then ShowedQueryMeasuresString = ShowedQueryMeasuresString + ",|"
          ShowedQueryMeasuresString += measureItem.MeasureName
          If measureItem.MeasureName.Equals(ItemUniqueName) Then
            ShowedQueryMeasuresString = ShowedQueryMeasuresString + ",|"
            ShowedQueryMeasuresString += DifferenceMeasureCaption
            ShowedQueryMeasuresString = ShowedQueryMeasuresString + ",|"
            ShowedQueryMeasuresString += DifferencePercentageIndexCaption
            ShowedQueryMeasuresString = ShowedQueryMeasuresString + ",|"
            ShowedQueryMeasuresString += DifferencePercentCaption
          End If
        Next measureItem
        ' The axis holding the measure gets a rebuilt set containing the extended measure list;
        ' the other axis keeps its current set with its NON EMPTY flag and dimension properties.
        Select Case ItemTableAxisIndex
          Case TableAxisIndexEnum.Column
            ' For a column measure, axis 1 keeps its set unchanged; IsNonEmptyDefinedOnRow governs
            ' axis 1 throughout this method.
            If Not ColumnDimensionColumns = "" Then
              ColumnQueryMDX = ""
              If currentQueryTableResult.IsNonEmptyDefinedOnRow Then
                ColumnQueryMDX += "NON EMPTY|"
              End If
              ColumnQueryMDX += ColumnDimensionColumns + "|"
              If Not RowIdentityMdx = "" Then
                ColumnQueryMDX = ColumnQueryMDX + "DIMENSION PROPERTIES|"
                ColumnQueryMDX += RowIdentityMdx + "|"
              End If
            End If
            If Not ColumnDimensionRows = "" AndAlso Not ShowedQueryMeasuresString = "" Then
              Dim MyDimensions As CPStrings = Nothing
              MyDimensions = New CPStrings()
              ' MyDimensions is filled with the hierarchy names on axis 0; each name is compared
              ' with DifferenceHierarchy.UniqueName to find where the measures sit in the cross
              ' join.
              currentQueryTableResult.ExtractColumnDimensions(MyDimensions, True)
              ColumnSlicerMdx = ""
              If MyDimensions IsNot Nothing AndAlso MyDimensions.Count > 0 Then
                If currentQueryTableResult.IsNonEmptyDefinedOnColumn Then
                  ColumnSlicerMdx += "NON EMPTY|"
                End If

                ' The measure set replaces the measures hierarchy at its position. One hierarchy
                ' gives just the braced list, two give a single CrossJoin, and more give one of
                ' three layouts chosen by where the measures sit.
                Select Case MyDimensions.Count
                  Case 1
                    ColumnSlicerMdx += "{|"
                    ColumnSlicerMdx += ShowedQueryMeasuresString + "|"
                    ColumnSlicerMdx += "}|"
                  Case 2
                    ColumnSlicerMdx += "CrossJoin|"
                    ColumnSlicerMdx += "(|"
                    Dim index As Integer = -1
                    For i As Integer = 0 To MyDimensions.Count - 1
                      ' The search finds the position of the measure's own hierarchy among the
                      ' axis hierarchies; it stays at -1 when the name is missing.
                      If MyDimensions.Item(i).Equals(DifferenceHierarchy.UniqueName) Then
                        index = i
                        Exit For
                      End If
                    Next
                    ' With two hierarchies, measures first means measures cross joined with the
                    ' other hierarchy's extract. Any other index, including -1, puts the first
                    ' hierarchy's extract before the measures.
                    If index = 0 Then
                      ColumnSlicerMdx += "{|"
                      ColumnSlicerMdx += ShowedQueryMeasuresString + "|"
                      ColumnSlicerMdx += "}|"
                      ColumnSlicerMdx += ",|"
                      ColumnSlicerMdx += currentQueryTableResult.QueryAxisObjects(0).GetExtractString(MyDimensions.Item(MyDimensions.Count - 1))
                    Else
                      ColumnSlicerMdx += currentQueryTableResult.QueryAxisObjects(0).GetExtractString(MyDimensions.Item(0))
                      ColumnSlicerMdx += ",|"
                      ColumnSlicerMdx += "{|"
                      ColumnSlicerMdx += ShowedQueryMeasuresString + "|"
                      ColumnSlicerMdx += "}|"
                    End If
                    ColumnSlicerMdx += ")|"
                  Case Is > 2

                    Dim indice As Integer = -1
                    For i As Integer = 0 To MyDimensions.Count - 1
                      If MyDimensions.Item(i).Equals(DifferenceHierarchy.UniqueName) Then
                        indice = i
                        Exit For
                      End If
                    Next
                    Dim CurrentSubDimensionName As String = ""
                    Dim FirstCheck As Boolean = True
                    ' Select Case on True runs the first Case whose comparison is True, so a
                    ' position of 0 is tested before the last position.
                    Select Case FirstCheck
                      Case indice = 0 : ColumnSlicerMdx += "CrossJoin|"
                        ColumnSlicerMdx += "(|"
                        ColumnSlicerMdx += "{|"
                        ColumnSlicerMdx += ShowedQueryMeasuresString + "|"
                        ColumnSlicerMdx += "}|"
                        ColumnSlicerMdx += ",|"

                        Dim CurrentSubDimension As String = ""
                        ' Every hierarchy after the measures is joined with commas into one name
                        ' string and passed to a single GetExtractString call, giving
                        ' CrossJoin({measures}, extract).
                        For i As Integer = 1 To MyDimensions.Count - 1
                          If Not CurrentSubDimension = "" Then CurrentSubDimension += ","
                          CurrentSubDimension += MyDimensions.Item(i)
                        Next
                        ColumnSlicerMdx += currentQueryTableResult.QueryAxisObjects(0).GetExtractString(CurrentSubDimension)

                        ColumnSlicerMdx += ")|"
                      Case indice = MyDimensions.Count - 1 : ColumnSlicerMdx += "CrossJoin|"
                        ColumnSlicerMdx += "(|"
                        Dim CurrentSubDimension As String = ""
                        ' When the measures are last, every earlier hierarchy is passed to one
                        ' GetExtractString call, and the measure set follows it in the CrossJoin.
                        For i As Integer = 0 To MyDimensions.Count - 2
                          If Not CurrentSubDimension = "" Then CurrentSubDimension += ","
                          CurrentSubDimension += MyDimensions.Item(i)
                        Next
                        ColumnSlicerMdx += currentQueryTableResult.QueryAxisObjects(0).GetExtractString(CurrentSubDimension)

                        ColumnSlicerMdx += ",|"
                        ColumnSlicerMdx += "{|"
                        ColumnSlicerMdx += ShowedQueryMeasuresString + "|"
                        ColumnSlicerMdx += "}|"


                        ColumnSlicerMdx += ")|"
                      ' For measures in the middle, the first two entries are joined inside
                      ' CrossJoinString, using the measure list in place of entry 1 when indice is
                      ' 1; each later entry then wraps the result in another CrossJoin.
                      Case Else
                        Dim CrossJoinString As String = ""
                        CrossJoinString += "CrossJoin|"
                        CrossJoinString += "(|"

                        CrossJoinString += currentQueryTableResult.QueryAxisObjects(0).GetExtractString(MyDimensions.Item(0))
                        CrossJoinString += ",|"
                        If indice = 1 Then
                          CrossJoinString += "{|"
                          CrossJoinString += ShowedQueryMeasuresString + "|"
                          CrossJoinString += "}|"
                        Else
                          CrossJoinString += currentQueryTableResult.QueryAxisObjects(0).GetExtractString(MyDimensions.Item(1))
                        End If
                        CrossJoinString += ")|"
                        ' Count is above 2 here, so remainingCount is at least 0 and the nesting
                        ' always runs.
                        Dim remainingCount As Integer = MyDimensions.Count - 3
                        If remainingCount >= 0 Then
                          ' One opening CrossJoin( is written for each entry from index 2 onward,
                          ' and each is closed as that entry is appended. With four entries and
                          ' the measures at index 2, the result is
                          ' CrossJoin(CrossJoin(CrossJoin(E0,E1),{M}),E3).
                          For i As Integer = 2 To MyDimensions.Count - 1
                            ColumnSlicerMdx += "CrossJoin|"
                            ColumnSlicerMdx += "(|"
                          Next
                          ColumnSlicerMdx += CrossJoinString
                          For i As Integer = 2 To MyDimensions.Count - 1
                            CurrentSubDimensionName = MyDimensions.Item(i)
                            ColumnSlicerMdx += ",|"
                            If CurrentSubDimensionName.Equals(DifferenceHierarchy.UniqueName) Then
                              ColumnSlicerMdx += "{|"
                              ColumnSlicerMdx += ShowedQueryMeasuresString + "|"
                              ColumnSlicerMdx += "}|"
                            Else
                              ColumnSlicerMdx += currentQueryTableResult.QueryAxisObjects(0).GetExtractString(CurrentSubDimensionName)
                            End If
                            ColumnSlicerMdx += ")|"
                          Next
                        End If
                    End Select
                End Select
                ' DIMENSION PROPERTIES for axis 0 is added only when a set was produced and the
                ' original axis carried properties.
                If Not ColumnSlicerMdx = "" Then
                  If Not ColumnIdentityMdx = "" Then
                    ColumnSlicerMdx += "DIMENSION PROPERTIES|"
                    ColumnSlicerMdx += ColumnIdentityMdx + "|"
                  End If
                End If
              End If
            End If
          ' For a row measure, the roles swap: axis 0 keeps its set with its NON EMPTY flag and
          ' properties, and axis 1 is rebuilt around the measure list.
          Case TableAxisIndexEnum.Row
            If Not ColumnDimensionRows = "" Then
              ColumnSlicerMdx = ""
              If currentQueryTableResult.IsNonEmptyDefinedOnColumn Then
                ColumnSlicerMdx += "NON EMPTY|"
              End If
              ColumnSlicerMdx += ColumnDimensionRows + "|"
              If Not ColumnIdentityMdx = "" Then
                ColumnSlicerMdx = ColumnSlicerMdx + "DIMENSION PROPERTIES|"
                ColumnSlicerMdx += ColumnIdentityMdx + "|"
              End If
            End If
            If Not ColumnDimensionColumns = "" AndAlso Not ShowedQueryMeasuresString = "" Then
              Dim MyDimensions As CPStrings = Nothing
              MyDimensions = New CPStrings()
              ' The hierarchy names now come from the row axis, and every extract below uses axis
              ' object 1, mirroring the column branch.
              currentQueryTableResult.ExtractRowDimensions(MyDimensions, True)
              ColumnQueryMDX = ""
              If MyDimensions IsNot Nothing AndAlso MyDimensions.Count > 0 Then
                If currentQueryTableResult.IsNonEmptyDefinedOnRow Then
                  ColumnQueryMDX += "NON EMPTY|"
                End If
                Select Case MyDimensions.Count
                  Case 1
                    ColumnQueryMDX += "{|"
                    ColumnQueryMDX += ShowedQueryMeasuresString + "|"
                    ColumnQueryMDX += "}|"
                  Case 2
                    ColumnQueryMDX += "CrossJoin|"
                    ColumnQueryMDX += "(|"
                    Dim index As Integer = -1
                    For i As Integer = 0 To MyDimensions.Count - 1
                      If MyDimensions.Item(i).Equals(DifferenceHierarchy.UniqueName) Then
                        index = i
                        Exit For
                      End If
                    Next
                    ' The two-hierarchy layout mirrors the column case: the measures first only
                    ' when the measure hierarchy is at index 0, otherwise after the first
                    ' hierarchy's extract.
                    If index = 0 Then
                      ColumnQueryMDX += "{|"
                      ColumnQueryMDX += ShowedQueryMeasuresString + "|"
                      ColumnQueryMDX += "}|"
                      ColumnQueryMDX += ",|"
                      ColumnQueryMDX += currentQueryTableResult.QueryAxisObjects(1).GetExtractString(MyDimensions.Item(MyDimensions.Count - 1))
                    Else
                      ColumnQueryMDX += currentQueryTableResult.QueryAxisObjects(1).GetExtractString(MyDimensions.Item(0))
                      ColumnQueryMDX += ",|"
                      ColumnQueryMDX += "{|"
                      ColumnQueryMDX += ShowedQueryMeasuresString + "|"
                      ColumnQueryMDX += "}|"
                    End If
                    ColumnQueryMDX += ")|"
                  Case Is > 2
                    Dim indice As Integer = -1
                    For i As Integer = 0 To MyDimensions.Count - 1
                      If MyDimensions.Item(i).Equals(DifferenceHierarchy.UniqueName) Then
                        indice = i
                        Exit For
                      End If
                    Next
                    Dim CurrentSubDimensionName As String = ""
                    Dim FirstCheck As Boolean = True
                    ' The first Case that evaluates to True wins, as in the column branch.
                    Select Case FirstCheck
                      Case indice = 0
                        ColumnQueryMDX += "CrossJoin|"
                        ColumnQueryMDX += "(|"
                        ColumnQueryMDX += "{|"
                        ColumnQueryMDX += ShowedQueryMeasuresString + "|"
                        ColumnQueryMDX += "}|"
                        ColumnQueryMDX += ",|"
                        Dim CurrentSubDimension As String = ""
                        For i As Integer = 1 To MyDimensions.Count - 1
                          If Not CurrentSubDimension = "" Then CurrentSubDimension += ","
                          CurrentSubDimension += MyDimensions.Item(i)
                        Next
                        ColumnQueryMDX += currentQueryTableResult.QueryAxisObjects(1).GetExtractString(CurrentSubDimension)
                        ColumnQueryMDX += ")|"
                      Case indice = MyDimensions.Count - 1
                        ColumnQueryMDX += "CrossJoin|"
                        ColumnQueryMDX += "(|"
                        Dim CurrentSubDimension As String = ""
                        For i As Integer = 0 To MyDimensions.Count - 2
                          If Not CurrentSubDimension = "" Then CurrentSubDimension += ","
                          CurrentSubDimension += MyDimensions.Item(i)
                        Next
                        ColumnQueryMDX += currentQueryTableResult.QueryAxisObjects(1).GetExtractString(CurrentSubDimension)
                        ColumnQueryMDX += ",|"
                        ColumnQueryMDX += "{|"
                        ColumnQueryMDX += ShowedQueryMeasuresString + "|"
                        ColumnQueryMDX += "}|"

                        ColumnQueryMDX += ")|"

                      ' The middle-position nesting is the same as in the column branch, built on
                      ' axis object 1.
                      Case Else
                        Dim CrossJoinString As String = ""
                        CrossJoinString += "CrossJoin|"
                        CrossJoinString += "(|"
                        CrossJoinString += currentQueryTableResult.QueryAxisObjects(1).GetExtractString(MyDimensions.Item(0))
                        CrossJoinString += ",|"
                        If indice = 1 Then
                          CrossJoinString += "{|"
                          CrossJoinString += ShowedQueryMeasuresString + "|"
                          CrossJoinString += "}|"
                        Else
                          CrossJoinString += currentQueryTableResult.QueryAxisObjects(1).GetExtractString(MyDimensions.Item(1))
                        End If
                        CrossJoinString += ")|"
                        Dim remainingCount As Integer = MyDimensions.Count - 3
                        If remainingCount >= 0 Then
                          ' Each entry from index 2 opens one CrossJoin( that its own loop pass
                          ' closes, so the parentheses balance for any count above 2.
                          For i As Integer = 2 To MyDimensions.Count - 1
                            ColumnQueryMDX += "CrossJoin|"
                            ColumnQueryMDX += "(|"
                          Next
                          ColumnQueryMDX += CrossJoinString
                          For i As Integer = 2 To MyDimensions.Count - 1
                            CurrentSubDimensionName = MyDimensions.Item(i)
                            ColumnQueryMDX += ",|"
                            If CurrentSubDimensionName.Equals(DifferenceHierarchy.UniqueName) Then
                              ColumnQueryMDX += "{|"
                              ColumnQueryMDX += ShowedQueryMeasuresString + "|"
                              ColumnQueryMDX += "}|"
                            Else
                              ColumnQueryMDX += currentQueryTableResult.QueryAxisObjects(1).GetExtractString(CurrentSubDimensionName)
                            End If
                            ColumnQueryMDX += ")|"
                          Next
                        End If
                    End Select
                End Select
                ' Axis 1 properties are re-added only when a rebuilt set exists and the original
                ' row axis had them.
                If Not ColumnQueryMDX = "" Then
                  If Not RowIdentityMdx = "" Then
                    ColumnQueryMDX += "DIMENSION PROPERTIES|"
                    ColumnQueryMDX += RowIdentityMdx + "|"
                  End If
                End If
              End If
            End If
        End Select
        ' Axis 0 is required for the SELECT; when no set was produced for it, the handler ends
        ' without running anything.
        If ColumnSlicerMdx = "" Then Exit Sub
        Dim ResultMDX As String = ""
        ' The existing WITH clause comes first, then the named set, then the three members that
        ' refer to it. The WITH keyword is written only once, by whichever part is added first.
        If Not currentQueryTableResult.WithClause = "" Then ResultMDX = ResultMDX + "WITH|" + currentQueryTableResult.WithClause + "|"
        If Not CustomExpressionMDX = "" Then
          If ResultMDX = "" Then ResultMDX += "WITH|"
          ResultMDX += CustomExpressionMDX + "|"
        End If
        If Not SortClause = "" Then
          If ResultMDX = "" Then ResultMDX += "WITH|"
          ResultMDX += SortClause + "|"
        End If
        If Not AdditionalWithClause = "" Then
          If ResultMDX = "" Then ResultMDX += "WITH|"
          ResultMDX += AdditionalWithClause + "|"
        End If
        If Not ResultMDX = "" Then
          ' GetWithMdx processes only the assembled WITH section, and only when there is one.
          ResultMDX = GetWithMdx(ResultMDX)
        End If
        ResultMDX += "SELECT|"
        ResultMDX += ColumnSlicerMdx + "|"
        ResultMDX += "ON AXIS(0)|"
        ' The second axis is written only when a set was built for it, so a query whose source had
        ' a single axis stays single-axis.
        If Not ColumnQueryMDX = "" Then
          ResultMDX += ",|"
          ResultMDX += ColumnQueryMDX + "|"
          ResultMDX += "ON AXIS(1)|"
        End If
        ResultMDX += "FROM|"
        ResultMDX += currentQueryTableResult.CubeName + "|"
        If Not currentQueryTableResult.WhereClause = "" Then ResultMDX += "WHERE|" + currentQueryTableResult.WhereClause
        ' CELL PROPERTIES is appended after CommonRoutines.OptimizeMdxCommand and joined with real
        ' line breaks instead of "|" tokens, so it does not go through that call.
        ResultMDX = CommonRoutines.OptimizeMdxCommand(ResultMDX)
        If Not currentQueryTableResult.CellPropertiesClause = "" Then ResultMDX += vbCrLf + vbCrLf + "CELL PROPERTIES" + vbCrLf + currentQueryTableResult.CellPropertiesClause
        If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
        ' Each run replaces the stored internal query with a new QueryHistory under the same
        ' parent as mvarQueryHistories.
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.PctOfParent)
        ' The short name drops "[Measures]", dots and brackets, so [Measures].[Sales] becomes
        ' Sales and the friendly name becomes MEASURE_DIFFERENCE_CALCULATIONS(Sales).
        mvarQueryInternalBase.ShortName = Replace(ItemUniqueName, "[Measures]", "")
        mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
        mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
        mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
        mvarQueryInternalBase.ItemUniqueName = ItemUniqueName
        mvarQueryInternalBase.FriendlyName = MEASURE_DIFFERENCE_CALCULATIONS & "(" & mvarQueryInternalBase.ShortName & ")"
        ' With table operations active, the new query is saved as the base MDX in both the table
        ' style and the field, so the next run of this handler starts from it.
        ' AdditionalRowsAndColumnsCalculation then produces the query that is actually run.
        If TestingMod_SumAndAverage = True Then
          If currentQueryTableResult.TableOperationsList.Count > 0 Then
            Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", ResultMDX)
            TableOperationsBaseMDX = ResultMDX
            ResultMDX = AdditionalRowsAndColumnsCalculation(sender, e, currentQueryTableResult, ResultMDX)
          End If

        End If

        ' An empty query from the previous step is not run; otherwise the new query runs through
        ' ExecuteInternalQuery with False.
        If Not ResultMDX = "" Then ExecuteInternalQuery(ResultMDX, False)
      Catch ex As Exception
        ' Any failure in the steps above is shown to the user with MEASURE_DIFFERENCE_CALCULATIONS
        ' as the title, and no query runs after it.
        MessageBox.Show(ex.Message, MEASURE_DIFFERENCE_CALCULATIONS, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
    End Sub

  End Class
End Namespace
