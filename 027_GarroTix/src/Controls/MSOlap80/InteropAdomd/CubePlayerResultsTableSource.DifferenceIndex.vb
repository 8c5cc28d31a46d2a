' Adds, for each measure in the current result table, a calculated "Diff-I" measure and reruns the
' table with those measures interleaved after their originals. Each "Diff-I" measure divides the
' measure's value at the current member of the first dimension on the measures axis by its value
' at the preceding member on that axis. OnDifferenceIndex reads the live QueryTableResult, or a
' result rebuilt from a stored base query without the sum and average measures, and assembles MDX
' text in pieces joined with "|" markers. That text has a WITH part holding a named set plus one
' calculated member per measure, a SELECT over both axes, and the cube, WHERE and cell properties
' of the source. The calculated members are written before the set name is known and are patched
' through the "SET_|" placeholder afterwards. The text then passes through GetWithMdx and
' CommonRoutines.OptimizeMdxCommand, mvarQueryInternalBase is replaced with a new history entry,
' and ExecuteInternalQuery runs it.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsTableSource
    Inherits CubePlayerTableSource

#Region " Calculated Minus^1 "
    ''' <summary>
    ''' Event handler whose sender and e arguments are not read; every input comes from
    ''' QueryTableResult, IQueryTableStyle, TestingMod_SumAndAverage and the stored base MDX.
    ''' </summary>
    Public NotOverridable Overrides Sub OnDifferenceIndex(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A and X1 come from axis 0 (DimensionPropertiesString(True) and
        ' NoDimensionPropertiesString), A2 and X2 from axis 1. They stay empty when the result has
        ' fewer axes, and that later decides whether a DIMENSION PROPERTIES clause or an AXIS(1)
        ' is written at all.
        Dim A As String = ""    'X-AXIS PROPERTIES
        Dim X1 As String = ""
        Dim X2 As String = ""
        Dim A2 As String = ""   'Y-AXIS PROPERTIES

        ' D receives the cube's MeasureHeirarchy; its UniqueName is compared with each axis
        ' dimension name to find where the measures sit inside a cross join.
        Dim D As Server.Heirarchy   'MEASURES HEIRARCHY

        Dim T As QueryContext.QueryMeasure  'CALCULATED MEASURES
        Dim MeasureCaption As String
        Dim NewMeasureUniqueName As String

        Dim WithMDX As String
        Dim DifferenceSetName As String
        Dim DifferenceSetMDX As String

        Dim sSumMembersSetString As String

        Dim RowDifferenceSetString As String
        Dim DifferenceSetString As String
        Dim ColumnDifferenceMeasureMdx As String

        ' Every step after the rebuild reads TempQueryTableResult, which is either the live
        ' QueryTableResult itself or a result rebuilt from the stored base MDX.
        Dim TempQueryTableResult As QueryContext.QueryTableResult

        ' Any exception shows its message, and every missing piece leads to a silent Exit Sub. On
        ' failure the table is left unchanged.
        Try

            ' This check is made on the live result even when TempQueryTableResult is rebuilt
            ' below, so a result without axes stops before any rebuild.
            If QueryTableResult Is Nothing OrElse
                QueryTableResult.QueryAxisObjects Is Nothing OrElse
                QueryTableResult.QueryAxisObjects.Count <= 0 Then Exit Sub

            ' Rebuild only when table operations are already applied, an earlier run stored a
            ' non-empty "TableOperationsBaseMDX" in the style, and TestingMod_SumAndAverage is on;
            ' otherwise the live result is used as it stands.
            If (QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) AndAlso TestingMod_SumAndAverage Then

                'ALLOWS TO PERFORM VARIOUS INDIRECT CALCULATIONS ON TOP OF
                ' THIS REQUIRES THE ORIGINAL AND THE COVERED QUERY ONLY
                Dim TableOperationsBaseMDX As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                ' The rebuilt result keeps the selected cube and the row and column hierarchies of
                ' the live result but takes its query text from the stored base MDX.
                TempQueryTableResult = New QueryContext.QueryTableResult(QueryTableResult.SelectedCube, TableOperationsBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                TempQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                ' Carrying the TableOperationsList over means the operations Count checked near
                ' the end of this handler still sees the operations of the live result.
                TempQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList
                Try
                    ' Only measures whose caption contains neither SUMA_STRING nor AVG_STRING are
                    ' copied, so sum and average columns from earlier operations get no Diff-I
                    ' measure of their own. An exception in this loop is swallowed, leaving
                    ' whatever measures were copied before it.
                    For Each ResultMeasure As QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                        If Not ResultMeasure.MeasureCaption.Contains(SUMA_STRING) AndAlso Not ResultMeasure.MeasureCaption.Contains(AVG_STRING) Then
                            TempQueryTableResult.QueryMeasures.Add(ResultMeasure)
                        End If
                    Next
                Catch ex As Exception
                End Try
            Else
                TempQueryTableResult = QueryTableResult
            End If

            ' Each measure yields one calculated member, so a missing or empty measure list leaves
            ' nothing to compute.
            If TempQueryTableResult.QueryMeasures Is Nothing Then Exit Sub
            If TempQueryTableResult.QueryMeasures.Count <= 0 Then Exit Sub

            ' Axis 0 supplies the column set and its dimension properties; axis 1, when present,
            ' supplies the row side.
            If TempQueryTableResult.QueryAxisObjects.Count > 0 Then
                X1 = TempQueryTableResult.QueryAxisObjects.Item(0).NoDimensionPropertiesString
                A &= TempQueryTableResult.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
            End If

            If TempQueryTableResult.QueryAxisObjects.Count > 1 Then
                X2 = TempQueryTableResult.QueryAxisObjects.Item(1).NoDimensionPropertiesString
                A2 &= TempQueryTableResult.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
            End If

            ' Without a column set there is nothing to put on AXIS(0), so stop.
            If X1 = "" Then Exit Sub

            ' MeasuresEntryString alternates each original measure with its new calculated one,
            ' separated by ",|". Example: measures [Measures].[Sales] and [Measures].[Cost] give
            ' "[Measures].[Sales],|<Sales Diff-I name>,|[Measures].[Cost],|<Cost Diff-I name>",
            ' each new name being what GetMemberUniqueName returned.
            Dim MeasuresEntryString As String = ""
            MeasureCaption = ""
            Dim CPMeasureCaptions As Strings.CPStrings = New Strings.CPStrings

            For Each T In TempQueryTableResult.QueryMeasures
                If MeasuresEntryString <> "" Then MeasuresEntryString &= ",|"
                MeasuresEntryString &= T.MeasureName

                MeasureCaption = T.MeasureCaption
                MeasureCaption &= " Diff-I"
                ' The caption plus " Diff-I" is passed to GetMemberUniqueName under "[Measures]"
                ' for this result; an empty return aborts the whole handler, not just this
                ' measure.
                NewMeasureUniqueName = GetMemberUniqueName("[Measures]", MeasureCaption, TempQueryTableResult)
                If NewMeasureUniqueName = "" Then Exit Sub

                If MeasuresEntryString <> "" Then MeasuresEntryString &= ",|"
                MeasuresEntryString &= NewMeasureUniqueName

                CPMeasureCaptions.Add(NewMeasureUniqueName)
            Next

            If CPMeasureCaptions.Count = 0 Then Exit Sub

            ' SumDimension is the first dimension on whichever axis holds the measures, and its
            ' current member is what each formula steps along. Any other MeasuresAxisPosition
            ' leaves it Nothing and stops the handler.
            Dim SumDimension As Server.Heirarchy = Nothing
            Select Case TempQueryTableResult.MeasuresAxisPosition
                Case QueryContext.AxisPositionEnum.xlColumns
                    SumDimension = TempQueryTableResult.GetFirstColumnDimension(True)
                Case QueryContext.AxisPositionEnum.xlRows
                    SumDimension = TempQueryTableResult.GetFirstRowDimension(True)
            End Select
            If SumDimension Is Nothing Then Exit Sub

            ColumnDifferenceMeasureMdx = ""
            If CPMeasureCaptions.Count > 0 AndAlso CPMeasureCaptions.Count = TempQueryTableResult.QueryMeasures.Count Then
                Dim SumMemberMdx As String = ""

                For I As Integer = 0 To CPMeasureCaptions.Count - 1

                    SumMemberMdx = ""
                    SumMemberMdx &= "'|"
                    ' Rank returns the 1-based position of the current member in the set while
                    ' Item is 0-based, so Item(Rank-1) is the current member and Item(Rank-2) the
                    ' one before it. Example: a member at rank 3 divides its value at Item(2) by
                    ' the value at Item(1); when that previous value is 0 the cell is NULL.
                    SumMemberMdx &= "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0,NULL,|"
                    SumMemberMdx &= "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|)/|"
                    SumMemberMdx &= "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|))))|"
                    SumMemberMdx &= "'|"
                    SumMemberMdx &= ",FORMAT_STRING='#,0.00'|"

                    ' The placeholders are replaced together with their trailing "|", so
                    ' "MEASURE_|)" becomes "[Measures].[Sales])" with no marker left inside the
                    ' formula. "SET_|" stays until the set name is known.
                    SumMemberMdx = Replace(SumMemberMdx, "MEASURE_|", TempQueryTableResult.QueryMeasures(I).MeasureName)
                    SumMemberMdx = Replace(SumMemberMdx, "DIMENSION_|", SumDimension.UniqueName)
                    ' Each definition reads "MEMBER|<new
                    ' name>|AS|'<formula>'|,FORMAT_STRING='#,0.00'|"; all of them are concatenated
                    ' into ColumnDifferenceMeasureMdx for the WITH part.
                    SumMemberMdx = "MEMBER|" & CPMeasureCaptions.Item(I) & "|AS|" & SumMemberMdx

                    ColumnDifferenceMeasureMdx &= SumMemberMdx & "|"
                Next
            End If

            If ColumnDifferenceMeasureMdx = "" Then Exit Sub

            DifferenceSetString = ""
            RowDifferenceSetString = ""
            DifferenceSetMDX = ""
            sSumMembersSetString = ""
            DifferenceSetName = ""

            ' The named set lists the SumDimension members found on the axis that carries the
            ' measures: Axis(0) when measures are on columns, Axis(1) when they are on rows. Rank
            ' and Item in every formula walk over this set, so the previous member is the previous
            ' one as displayed on that axis.
            Select Case TempQueryTableResult.MeasuresAxisPosition
                Case QueryContext.AxisPositionEnum.xlColumns
                    DifferenceSetName &= "CubePlayerColumnDifferenceSet"
                    ' GetSetUniqueName supplies the name used for the set in this result; an empty
                    ' name aborts before any query is built.
                    DifferenceSetName = GetSetUniqueName(DifferenceSetName, TempQueryTableResult)
                    If DifferenceSetName = "" Then Exit Sub
                    DifferenceSetMDX &= "SET|"
                    DifferenceSetMDX &= DifferenceSetName & "|"
                    DifferenceSetMDX &= "AS|"
                    DifferenceSetMDX &= "'|"
                    DifferenceSetMDX &= "Extract ( Axis(0) , " & SumDimension.UniqueName & ")|"
                    DifferenceSetMDX &= "'|"
                Case QueryContext.AxisPositionEnum.xlRows
                    DifferenceSetName &= "CubePlayerRowDifferenceSet"
                    DifferenceSetName = GetSetUniqueName(DifferenceSetName, TempQueryTableResult)
                    If DifferenceSetName = "" Then Exit Sub
                    DifferenceSetMDX &= "SET|"
                    DifferenceSetMDX &= DifferenceSetName & "|"
                    DifferenceSetMDX &= "AS|"
                    DifferenceSetMDX &= "'|"
                    DifferenceSetMDX &= "Extract ( Axis(1) , " & SumDimension.UniqueName & ")|"
                    DifferenceSetMDX &= "'|"
            End Select
            ' Only now is the set name known, so every "SET_|" placeholder in the calculated
            ' members is replaced with it.
            ColumnDifferenceMeasureMdx = Replace(ColumnDifferenceMeasureMdx, "SET_|", DifferenceSetName)

            D = Nothing
            D = TempQueryTableResult.SelectedCube.MeasureHeirarchy

            ' Without the measures hierarchy the measures cannot be located among the axis
            ' dimensions, so the cross joins could not be arranged.
            If D Is Nothing Then Exit Sub

            ' With measures on columns the rows keep their original set and the columns are
            ' rebuilt with MeasuresEntryString in place of the measures dimension; with measures
            ' on rows it is the reverse.
            Select Case TempQueryTableResult.MeasuresAxisPosition
                Case QueryContext.AxisPositionEnum.xlColumns
                    ' The row axis is copied from the source's axis-1 set, keeping NON EMPTY and
                    ' its dimension properties, only when a second axis exists.
                    If X2 <> "" Then
                        RowDifferenceSetString = ""
                        If TempQueryTableResult.IsNonEmptyDefinedOnRow Then RowDifferenceSetString &= "NON EMPTY|"
                        RowDifferenceSetString &= X2
                        If A2 <> "" Then
                            RowDifferenceSetString &= "DIMENSION PROPERTIES|"
                            RowDifferenceSetString &= A2 & "|"
                        End If
                    End If

                    If X1 <> "" AndAlso MeasuresEntryString <> "" Then
                        Dim CPColumnDimensions As Strings.CPStrings
                        CPColumnDimensions = New Strings.CPStrings
                        ' CPColumnDimensions receives the dimension unique names of axis 0. The
                        ' measures' position among them decides where {MeasuresEntryString} goes
                        ' in the cross join.
                        TempQueryTableResult.ExtractColumnDimensions(CPColumnDimensions, True)

                        DifferenceSetString = ""
                        If Not CPColumnDimensions Is Nothing AndAlso CPColumnDimensions.Count > 0 Then
                            If TempQueryTableResult.IsNonEmptyDefinedOnColumn Then DifferenceSetString &= "NON EMPTY|"

                            Dim I As Integer
                            Select Case CPColumnDimensions.Count
                                ' With one dimension, the axis is just the interleaved measure
                                ' set.
                                Case 1
                                    DifferenceSetString &= "{|"
                                    DifferenceSetString &= MeasuresEntryString & "|"
                                    DifferenceSetString &= "}|"
                                Case 2
                                    DifferenceSetString &= "CrossJoin|"
                                    DifferenceSetString &= "(|"
                                    For I = 0 To CPColumnDimensions.Count - 1
                                        If CPColumnDimensions.Item(I).Equals(D.UniqueName) Then Exit For
                                    Next
                                    ' Example: dimensions ([Measures], [Time]) give
                                    ' CrossJoin({measures}, axis-0 extract of [Time]); dimensions
                                    ' ([Time], [Measures]) give CrossJoin(axis-0 extract of
                                    ' [Time], {measures}).
                                    If I = 0 Then
                                        DifferenceSetString &= "{|"
                                        DifferenceSetString &= MeasuresEntryString & "|"
                                        DifferenceSetString &= "}|"
                                        DifferenceSetString &= ",|"
                                        DifferenceSetString &= TempQueryTableResult.QueryAxisObjects.Item(0).GetExtractString(CPColumnDimensions.Item(CPColumnDimensions.Count - 1))
                                    Else
                                        DifferenceSetString &= TempQueryTableResult.QueryAxisObjects.Item(0).GetExtractString(CPColumnDimensions.Item(0))
                                        DifferenceSetString &= ",|"
                                        DifferenceSetString &= "{|"
                                        DifferenceSetString &= MeasuresEntryString & "|"
                                        DifferenceSetString &= "}|"
                                    End If
                                    DifferenceSetString &= ")|"
                                Case Is > 2
                                    For I = 0 To CPColumnDimensions.Count - 1
                                        If CPColumnDimensions.Item(I).Equals(D.UniqueName) Then Exit For
                                    Next
                                    Dim ColumnDimensionsList As String = ""
                                    Dim J As Integer
                                    Select Case True
                                        ' Measures first: all remaining dimension names are joined
                                        ' with commas into one GetExtractString call, which is
                                        ' cross joined after the measure set.
                                        Case (I = 0)
                                            DifferenceSetString &= "CrossJoin|"
                                            DifferenceSetString &= "(|"
                                            DifferenceSetString &= "{|"
                                            DifferenceSetString &= MeasuresEntryString & "|"
                                            DifferenceSetString &= "}|"
                                            DifferenceSetString &= ",|"
                                            For J = 1 To CPColumnDimensions.Count - 1
                                                If ColumnDimensionsList <> "" Then ColumnDimensionsList &= ","
                                                ColumnDimensionsList &= CPColumnDimensions(J)
                                            Next
                                            DifferenceSetString &= TempQueryTableResult.QueryAxisObjects.Item(0).GetExtractString(ColumnDimensionsList)
                                            DifferenceSetString &= ")|"
                                        ' Measures last: every other dimension goes into one
                                        ' GetExtractString call placed before the measure set.
                                        Case (I = CPColumnDimensions.Count - 1)
                                            DifferenceSetString &= "CrossJoin|"
                                            DifferenceSetString &= "(|"
                                            For J = 0 To CPColumnDimensions.Count - 2
                                                If ColumnDimensionsList <> "" Then ColumnDimensionsList &= ","
                                                ColumnDimensionsList &= CPColumnDimensions(J)
                                            Next
                                            DifferenceSetString &= TempQueryTableResult.QueryAxisObjects.Item(0).GetExtractString(ColumnDimensionsList)
                                            DifferenceSetString &= ",|"
                                            DifferenceSetString &= "{|"
                                            DifferenceSetString &= MeasuresEntryString & "|"
                                            DifferenceSetString &= "}|"
                                            DifferenceSetString &= ")|"
                                        Case Else
                                            Dim DefaultColumnDimensionCmd As String = ""
                                            DefaultColumnDimensionCmd &= "CrossJoin|"
                                            DefaultColumnDimensionCmd &= "(|"
                                            DefaultColumnDimensionCmd &= TempQueryTableResult.QueryAxisObjects.Item(0).GetExtractString(CPColumnDimensions.Item(0))
                                            DefaultColumnDimensionCmd &= ",|"
                                            If I = 1 Then
                                                DefaultColumnDimensionCmd &= "{|"
                                                DefaultColumnDimensionCmd &= MeasuresEntryString & "|"
                                                DefaultColumnDimensionCmd &= "}|"
                                            Else
                                                DefaultColumnDimensionCmd &= TempQueryTableResult.QueryAxisObjects.Item(0).GetExtractString(CPColumnDimensions.Item(1))
                                            End If
                                            DefaultColumnDimensionCmd &= ")|"

                                            J = CPColumnDimensions.Count - 3
                                            If J >= 0 Then
                                                ' Count-2 "CrossJoin(" openers are written first;
                                                ' each pass of the next loop closes one of them
                                                ' after adding its dimension, so the parentheses
                                                ' balance.
                                                For K As Integer = 2 To CPColumnDimensions.Count - 1
                                                    DifferenceSetString &= "CrossJoin|"
                                                    DifferenceSetString &= "(|"
                                                Next
                                                DifferenceSetString &= DefaultColumnDimensionCmd
                                                For K As Integer = 2 To CPColumnDimensions.Count - 1
                                                    ColumnDimensionsList = CPColumnDimensions.Item(K)
                                                    DifferenceSetString &= ",|"
                                                    ' Measures found at position K are written as the
                                                    ' interleaved set; any other dimension uses
                                                    ' GetExtractString of axis 0.
                                                    If ColumnDimensionsList.Equals(D.UniqueName) Then
                                                        DifferenceSetString &= "{|"
                                                        DifferenceSetString &= MeasuresEntryString & "|"
                                                        DifferenceSetString &= "}|"
                                                    Else
                                                        DifferenceSetString &= TempQueryTableResult.QueryAxisObjects.Item(0).GetExtractString(ColumnDimensionsList)
                                                    End If
                                                    DifferenceSetString &= ")|"
                                                Next
                                            End If
                                    End Select
                            End Select

                            ' The axis-0 dimension properties follow the column set, so the new
                            ' query requests the same member properties as the source.
                            If DifferenceSetString <> "" AndAlso A <> "" Then
                                DifferenceSetString &= "DIMENSION PROPERTIES|"
                                DifferenceSetString &= A & "|"
                            End If
                        End If

                    End If

                ' Mirror of the columns case: the column axis is copied from the source with its
                ' NON EMPTY and dimension properties, and the row axis is rebuilt around the
                ' measures.
                Case QueryContext.AxisPositionEnum.xlRows
                    If X1 <> "" Then
                        DifferenceSetString = ""
                        If TempQueryTableResult.IsNonEmptyDefinedOnColumn Then DifferenceSetString &= "NON EMPTY|"
                        DifferenceSetString &= X1
                        If A <> "" Then
                            DifferenceSetString &= "DIMENSION PROPERTIES|"
                            DifferenceSetString &= A & "|"
                        End If
                    End If

                    If X2 <> "" AndAlso MeasuresEntryString <> "" Then
                        Dim CPRowDimensions As Strings.CPStrings
                        CPRowDimensions = New Strings.CPStrings
                        ' CPRowDimensions receives the dimension unique names of axis 1. The
                        ' placement rules below match the column branch, with GetExtractString
                        ' taken from axis 1.
                        TempQueryTableResult.ExtractRowDimensions(CPRowDimensions, True)

                        RowDifferenceSetString = ""
                        If Not CPRowDimensions Is Nothing AndAlso CPRowDimensions.Count > 0 Then
                            If TempQueryTableResult.IsNonEmptyDefinedOnRow Then RowDifferenceSetString &= "NON EMPTY|"

                            Dim I As Integer
                            Select Case CPRowDimensions.Count
                                Case 1
                                    RowDifferenceSetString &= "{|"
                                    RowDifferenceSetString &= MeasuresEntryString & "|"
                                    RowDifferenceSetString &= "}|"
                                Case 2
                                    RowDifferenceSetString &= "CrossJoin|"
                                    RowDifferenceSetString &= "(|"
                                    For I = 0 To CPRowDimensions.Count - 1
                                        If CPRowDimensions.Item(I).Equals(D.UniqueName) Then Exit For
                                    Next
                                    If I = 0 Then
                                        RowDifferenceSetString &= "{|"
                                        RowDifferenceSetString &= MeasuresEntryString & "|"
                                        RowDifferenceSetString &= "}|"
                                        RowDifferenceSetString &= ",|"
                                        RowDifferenceSetString &= TempQueryTableResult.QueryAxisObjects.Item(1).GetExtractString(CPRowDimensions.Item(CPRowDimensions.Count - 1))
                                    Else
                                        RowDifferenceSetString &= TempQueryTableResult.QueryAxisObjects.Item(1).GetExtractString(CPRowDimensions.Item(0))
                                        RowDifferenceSetString &= ",|"
                                        RowDifferenceSetString &= "{|"
                                        RowDifferenceSetString &= MeasuresEntryString & "|"
                                        RowDifferenceSetString &= "}|"
                                    End If
                                    RowDifferenceSetString &= ")|"
                                Case Is > 2
                                    For I = 0 To CPRowDimensions.Count - 1
                                        If CPRowDimensions.Item(I).Equals(D.UniqueName) Then Exit For
                                    Next
                                    Dim RowDimensionsList As String = ""
                                    Dim J As Integer
                                    Select Case True
                                        Case (I = 0)
                                            RowDifferenceSetString &= "CrossJoin|"
                                            RowDifferenceSetString &= "(|"
                                            RowDifferenceSetString &= "{|"
                                            RowDifferenceSetString &= MeasuresEntryString & "|"
                                            RowDifferenceSetString &= "}|"
                                            RowDifferenceSetString &= ",|"
                                            For J = 1 To CPRowDimensions.Count - 1
                                                If RowDimensionsList <> "" Then RowDimensionsList &= ","
                                                RowDimensionsList &= CPRowDimensions(J)
                                            Next
                                            RowDifferenceSetString &= TempQueryTableResult.QueryAxisObjects.Item(1).GetExtractString(RowDimensionsList)
                                            RowDifferenceSetString &= ")|"
                                        Case (I = CPRowDimensions.Count - 1)
                                            RowDifferenceSetString &= "CrossJoin|"
                                            RowDifferenceSetString &= "(|"
                                            For J = 0 To CPRowDimensions.Count - 2
                                                If RowDimensionsList <> "" Then RowDimensionsList &= ","
                                                RowDimensionsList &= CPRowDimensions(J)
                                            Next
                                            RowDifferenceSetString &= TempQueryTableResult.QueryAxisObjects.Item(1).GetExtractString(RowDimensionsList)
                                            RowDifferenceSetString &= ",|"
                                            RowDifferenceSetString &= "{|"
                                            RowDifferenceSetString &= MeasuresEntryString & "|"
                                            RowDifferenceSetString &= "}|"
                                            RowDifferenceSetString &= ")|"
                                        Case Else
                                            Dim DefaultRowDimensionCmd As String = ""
                                            DefaultRowDimensionCmd &= "CrossJoin|"
                                            DefaultRowDimensionCmd &= "(|"
                                            DefaultRowDimensionCmd &= TempQueryTableResult.QueryAxisObjects.Item(1).GetExtractString(CPRowDimensions.Item(0))
                                            DefaultRowDimensionCmd &= ",|"
                                            If I = 1 Then
                                                DefaultRowDimensionCmd &= "{|"
                                                DefaultRowDimensionCmd &= MeasuresEntryString & "|"
                                                DefaultRowDimensionCmd &= "}|"
                                            Else
                                                DefaultRowDimensionCmd &= TempQueryTableResult.QueryAxisObjects.Item(1).GetExtractString(CPRowDimensions.Item(1))
                                            End If
                                            DefaultRowDimensionCmd &= ")|"

                                            J = CPRowDimensions.Count - 3
                                            If J >= 0 Then
                                                For K As Integer = 2 To CPRowDimensions.Count - 1
                                                    RowDifferenceSetString &= "CrossJoin|"
                                                    RowDifferenceSetString &= "(|"
                                                Next
                                                RowDifferenceSetString &= DefaultRowDimensionCmd
                                                For K As Integer = 2 To CPRowDimensions.Count - 1
                                                    RowDimensionsList = CPRowDimensions.Item(K)
                                                    RowDifferenceSetString &= ",|"
                                                    If RowDimensionsList.Equals(D.UniqueName) Then
                                                        RowDifferenceSetString &= "{|"
                                                        RowDifferenceSetString &= MeasuresEntryString & "|"
                                                        RowDifferenceSetString &= "}|"
                                                    Else
                                                        RowDifferenceSetString &= TempQueryTableResult.QueryAxisObjects.Item(1).GetExtractString(RowDimensionsList)
                                                    End If
                                                    RowDifferenceSetString &= ")|"
                                                Next
                                            End If
                                    End Select
                            End Select

                            ' The axis-1 dimension properties follow the rebuilt row set, as on
                            ' the column side.
                            If RowDifferenceSetString <> "" AndAlso A2 <> "" Then
                                RowDifferenceSetString &= "DIMENSION PROPERTIES|"
                                RowDifferenceSetString &= A2 & "|"
                            End If
                        End If
                    End If
            End Select

            ' AXIS(0) is required in the SELECT, so if no column set was built the handler stops
            ' here.
            If DifferenceSetString = "" Then Exit Sub

            WithMDX = ""
            ' The source WITH clause comes first, then the difference set, then the calculated
            ' members. "WITH|" is written only once, by whichever part is first non-empty.
            If TempQueryTableResult.WithClause <> "" Then WithMDX &= "WITH|" & TempQueryTableResult.WithClause & "|"

            If DifferenceSetMDX <> "" Then
                If WithMDX = "" Then WithMDX &= "WITH|"
                WithMDX &= DifferenceSetMDX & "|"
            End If

            If sSumMembersSetString <> "" Then
                If WithMDX = "" Then WithMDX &= "WITH|"
                WithMDX &= sSumMembersSetString & "|"
            End If

            If ColumnDifferenceMeasureMdx <> "" Then
                If WithMDX = "" Then WithMDX &= "WITH|"
                WithMDX &= ColumnDifferenceMeasureMdx & "|"
            End If
            ' GetWithMdx is applied only when a WITH part exists; otherwise the text starts
            ' directly with SELECT.
            If WithMDX <> "" Then WithMDX = GetWithMdx(WithMDX)

            ' Apart from what GetWithMdx did to the WITH part, the text now follows
            ' "WITH|...|SELECT|<column set>|ON AXIS(0)|,|<row set>|ON
            ' AXIS(1)|FROM|<cube>|WHERE|<slicer>".
            WithMDX &= "SELECT|"
            WithMDX &= DifferenceSetString & "|"
            WithMDX &= "ON AXIS(0)|"

            ' AXIS(1) is added only when a row set was built, so a one-axis source yields a
            ' one-axis query.
            If RowDifferenceSetString <> "" Then
                WithMDX &= ",|"
                WithMDX &= RowDifferenceSetString & "|"
                WithMDX &= "ON AXIS(1)|"
            End If

            WithMDX &= "FROM|"
            WithMDX &= TempQueryTableResult.CubeName & "|"
            If TempQueryTableResult.WhereClause <> "" Then WithMDX &= "WHERE|" & TempQueryTableResult.WhereClause

            ' OptimizeMdxCommand runs before CELL PROPERTIES is appended, so that clause is added
            ' after it untouched, separated by two line breaks.
            WithMDX = CommonRoutines.OptimizeMdxCommand(WithMDX)

            If TempQueryTableResult.CellPropertiesClause <> "" Then WithMDX &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & TempQueryTableResult.CellPropertiesClause

            'TABLE FUNCTIONS
            If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing
            ' mvarQueryInternalBase is replaced with a new QueryHistory under
            ' mvarQueryHistories.Parent, typed TableOperations_Calculations. Its friendly name
            ' combines the difference menu caption with the all-measures short name.
            mvarQueryInternalBase = New Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.TableOperations_Calculations)
            mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.MEASURE_ALL
            mvarQueryInternalBase.ItemUniqueName = "[All Measures]"
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE & "(" & mvarQueryInternalBase.ShortName & ")"

            If TestingMod_SumAndAverage Then
                'WE STORE THE ORIGINAL AVG/SUM QUERY IN THE HASHTABLE
                'THEN WITHOUT RESETTING THE TABLEOPERATIONS WE CAN PERFORM A DIFFERENT CALCULATION
                'BASED ON THE FIRST CALCULATED COLUMN OUTPUT
                If TempQueryTableResult.TableOperationsList.Count > 0 Then
                    ' The difference query is stored as the new base MDX, both in the style and in
                    ' the class-level TableOperationsBaseMDX, before
                    ' AdditionalRowsAndColumnsCalculation rewrites WithMDX. The stored copy is
                    ' therefore the query without the extra rows and columns, and it is what the
                    ' rebuild at the start of this handler reads on the next run.
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", WithMDX)
                    TableOperationsBaseMDX = WithMDX
                    WithMDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, TempQueryTableResult, WithMDX)
                End If
            End If

            ' Execution is skipped only when AdditionalRowsAndColumnsCalculation returned an empty
            ' string.
            If WithMDX <> "" Then ExecuteInternalQuery(WithMDX, False)

        Catch ex As Exception
            ' Errors from any step, query execution included, are shown in a message box and not
            ' rethrown.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub
#End Region

End Class
End Namespace
