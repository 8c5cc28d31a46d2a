' Works out and stores the display order of the row and column axes' hierarchies together with a
' "[Measures]" entry, and swaps set functions between the row and column function selectors.
' OrganiseDimensionsCollect reads one axis's stored order, either by splitting
' QueryDesigner.MeasurePosition on " | " or from a data source's OrganizeDimensions, and returns
' it as a CPStrings list. PrepareDimensionOrderRows and PrepareDimensionOrderColumns take such a
' list and reconcile it with that axis's current hierarchies. Each then rewrites the axis's
' OrganizeDimensions and writes the joined order to mvarQueryDesigner.MeasurePosition, one
' property shared by both axes. IsContributionThenExit reports whether the row selector holds a
' "Contribution" function and can switch off the row source's generate option.
Imports C1.Win.C1FlexGrid

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Strings

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

#Region "Functions and Subs"
    ''' <summary>
    ''' Returns the stored order for one axis, with Source being "Row" or "Col", compared
    ''' case-sensitively; any other value, or a False IsMeasureInRow/IsMeasureInColumn flag, yields
    ''' an empty list. When QueryDesigner.IsAkBool is True the order comes from splitting
    ''' MeasurePosition, otherwise from the data source's OrganizeDimensions. For example, a
    ''' MeasurePosition of "[A] | [Measures]" gives the two entries "[A]" and "[Measures]".
    ''' </summary>
    Private Function OrganiseDimensionsCollect(ByVal Source As String) As CPStrings
        Dim ColStrings As New CPStrings
        Dim RowStrings() As String
        Dim RowS As String
        Dim RowI, ColI As Integer
        Dim ColS As String
        Dim ColStringsX() As String
        Dim RowIX As Integer

        If Source = "Row" Then
            If QueryDesigner.IsAkBool = True Then
                If IsMeasureInRow = True Then
                    ' Split uses the whole " | " separator; an empty MeasurePosition yields one
                    ' empty piece, which the loop skips, so the result stays empty.
                    RowStrings = Split(QueryDesigner.MeasurePosition, " | ")
                    If RowStrings.Length > 0 Then
                        For RowI = 0 To RowStrings.Length - 1
                            If String.IsNullOrEmpty(RowStrings(RowI)) = False Then
                                ColStrings.Add(RowStrings(RowI))
                            End If
                        Next
                    End If
                End If
            Else
                If IsMeasureInRow = True Then
                    ' Entries are copied as they stand, including any empty strings, unlike the
                    ' MeasurePosition branch.
                    For Each RowS In mvarRowDataSource.OrganizeDimensions
                        ColStrings.Add(RowS)
                    Next
                End If
            End If
        Else
            ' A Source of neither "Row" nor "Col" falls through both tests and the empty list is
            ' returned.
            If Source = "Col" Then
                If QueryDesigner.IsAkBool = True Then
                    If IsMeasureInColumn = True Then
                        ColStringsX = Split(QueryDesigner.MeasurePosition, " | ")
                        If ColStringsX.Length > 0 Then
                            For RowIX = 0 To ColStringsX.Length - 1
                                ' Empty pieces are dropped, as in the row branch above.
                                If String.IsNullOrEmpty(ColStringsX(RowIX)) = False Then
                                    ColStrings.Add(ColStringsX(RowIX))
                                End If
                            Next
                        End If
                    End If
                Else
                    If IsMeasureInColumn = True Then
                        ' Column counterpart of the row copy above, read from
                        ' mvarColumnDataSource.
                        For Each ColS In mvarColumnDataSource.OrganizeDimensions
                            ColStrings.Add(ColS)
                        Next
                    End If
                End If
            End If
        End If

        Return ColStrings
    End Function
    ''' <summary>
    ''' Rebuilds the row axis order from ColStrings, the previous order, so that it fits
    ''' mvarRowDataSource.CPHeirarchies and keeps the measure's place where it can. Nothing happens
    ''' when ColStrings is Nothing; the caller's ColStrings may itself change, since "[Measures]" is
    ''' appended to it when missing.
    ''' </summary>
    Private Sub PrepareDimensionOrderRows(ByVal ColStrings As CPStrings)
        Dim SwapHierarchiesHave As Boolean
        Dim SwapHierarchiesHaveMeasure As Boolean
        Dim ColsMeasure As Boolean
        Dim ColsMeasureNextField As Boolean
        Dim ColsMeasureLast As Boolean
        Dim ColsMeasureFirst As Boolean

        Dim ColumnNewStrings As CPStrings
        Dim ColStringsBefore As String
        Dim ColStringsNext As String
        Dim ColCPH As CPHeirarchy
        Dim ColCPH_i As Integer
        Dim ColCPH_Pos As Integer
        Dim CPH_ As CPHeirarchy
        Dim RowCPH As CPHeirarchy
        Dim RowCPH_i As Integer
        Dim MeasurePosition As String

        If Not ColStrings Is Nothing Then
            ColumnNewStrings = New CPStrings
            ColStringsBefore = ""
            ColStringsNext = ""
            SwapHierarchiesHave = False
            SwapHierarchiesHaveMeasure = False
            ColsMeasure = False
            ColsMeasureNextField = False
            ColsMeasureLast = False
            ColsMeasureFirst = False
            ' With no previous order, the result is every hierarchy in its current order followed
            ' by "[Measures]"; hierarchies A and B give A, B, [Measures].
            If ColStrings.Count <= 0 Then
                For Each ColCPH In mvarRowDataSource.CPHeirarchies
                    ColumnNewStrings.Add(ColCPH.UniqueName)
                Next
                ColumnNewStrings.Add("[Measures]")
            Else
                ' Finds only the first entry starting with "[Measures]", case-insensitively, and
                ' records whether it is the last entry. The flag is set before any "[Measures]" is
                ' appended below, so an appended entry never counts as last.
                For ColCPH_i = 0 To ColStrings.Count - 1
                    If ColStrings(ColCPH_i).ToUpper.StartsWith("[Measures]".ToUpper) Then
                        SwapHierarchiesHaveMeasure = True
                        If ColCPH_i = ColStrings.Count - 1 Then
                            ColsMeasureLast = True
                        End If
                        Exit For
                    End If
                Next
                ' With exactly one measure entry, ColStrings.Count - 1 is now the number of
                ' non-measure entries, which the three count comparisons below test against the
                ' current hierarchy count.
                If SwapHierarchiesHaveMeasure = False Then ColStrings.Add("[Measures]")
                ' Equal counts mean the axis has as many hierarchies as before, for example after
                ' a reorder. The new list takes the hierarchies in their current CPHeirarchies
                ' order and only keeps the measure's place relative to them.
                If mvarRowDataSource.CPHeirarchies.Count = ColStrings.Count - 1 Then
                    SwapHierarchiesHave = True
                    ColCPH_Pos = 0

                    For ColCPH_i = 0 To ColStrings.Count - 1
                        If ColStrings(ColCPH_i).ToUpper.StartsWith("[Measures]".ToUpper) Then
                            ColCPH_Pos = ColCPH_i
                            ' The measure was first, so it stays first, ahead of every hierarchy.
                            If ColCPH_i = 0 Then
                                ColumnNewStrings.Add(ColStrings(ColCPH_i))
                                For Each RowCPH In mvarRowDataSource.CPHeirarchies
                                    ColumnNewStrings.Add(RowCPH.UniqueName)
                                Next
                            Else
                                ' The measure was last, so every hierarchy comes first and the
                                ' measure entry follows.
                                If ColCPH_i = ColStrings.Count - 1 Then
                                    For Each RowCPH In mvarRowDataSource.CPHeirarchies
                                        ColumnNewStrings.Add(RowCPH.UniqueName)
                                    Next
                                    ColumnNewStrings.Add(ColStrings(ColCPH_i))
                                Else
                                    ' The measure was in the middle, so it is re-inserted right
                                    ' after the hierarchy whose UniqueName equals,
                                    ' case-sensitively, the entry that preceded it. For example,
                                    ' an old order A, [Measures], B with hierarchies now B, A
                                    ' gives B, A, [Measures].
                                    ColStringsBefore = ColStrings(ColCPH_i - 1)
                                    ColStringsNext = ColStrings(ColCPH_i + 1)
                                    For Each RowCPH In mvarRowDataSource.CPHeirarchies
                                        ColumnNewStrings.Add(RowCPH.UniqueName)
                                        If RowCPH.UniqueName = ColStringsBefore Then
                                            ColumnNewStrings.Add(ColStrings(ColCPH_i))
                                        End If
                                    Next
                                End If
                            End If
                            Exit For
                        End If
                    Next
                Else
                    ' More hierarchies than before: the old order is kept and only the last entry
                    ' of CPHeirarchies is added, whichever hierarchy was actually new.
                    If mvarRowDataSource.CPHeirarchies.Count > ColStrings.Count - 1 Then
                        ' The measure was not last, or was just appended, so the old order is
                        ' copied in full and then the last hierarchy is added. For example, an old
                        ' order [Measures], A with hierarchies A, B gives [Measures], A, B.
                        If ColsMeasureLast = False Then
                            For ColCPH_i = 0 To ColStrings.Count - 1
                                ColumnNewStrings.Add(ColStrings(ColCPH_i))
                            Next

                            ColumnNewStrings.Add(mvarRowDataSource.CPHeirarchies(mvarRowDataSource.CPHeirarchies.Count - 1).UniqueName)
                        Else
                            ' The measure was last, so the old order is copied without its last
                            ' entry, then the last hierarchy and "[Measures]" are added, keeping
                            ' the measure at the end. For example, an old order A, [Measures] with
                            ' hierarchies A, B gives A, B, [Measures].
                            For ColCPH_i = 0 To ColStrings.Count - 2
                                ColumnNewStrings.Add(ColStrings(ColCPH_i))
                            Next

                            ColumnNewStrings.Add(mvarRowDataSource.CPHeirarchies(mvarRowDataSource.CPHeirarchies.Count - 1).UniqueName)
                            ColumnNewStrings.Add("[Measures]")
                        End If
                    Else
                        ' Fewer hierarchies than before: old entries are kept in their old order
                        ' if they start with "[Measures]" or match a current hierarchy's
                        ' UniqueName case-insensitively, and the rest are dropped. For example, an
                        ' old order A, [Measures], B with only B left gives [Measures], B.
                        If mvarRowDataSource.CPHeirarchies.Count < ColStrings.Count - 1 Then
                            For ColCPH_i = 0 To ColStrings.Count - 1
                                If ColStrings(ColCPH_i).ToUpper.StartsWith("[Measures]".ToUpper) Then
                                    SwapHierarchiesHaveMeasure = True
                                    ColumnNewStrings.Add(ColStrings(ColCPH_i))
                                Else
                                    ' Here SwapHierarchiesHaveMeasure is reused as a per-entry
                                    ' flag meaning that the entry matches a current hierarchy.
                                    SwapHierarchiesHaveMeasure = False
                                    For Each CPH_ In mvarRowDataSource.CPHeirarchies
                                        If CPH_.UniqueName.ToUpper = ColStrings(ColCPH_i).ToUpper Then
                                            SwapHierarchiesHaveMeasure = True
                                            Exit For
                                        End If
                                    Next
                                    If SwapHierarchiesHaveMeasure = True Then
                                        ColumnNewStrings.Add(ColStrings(ColCPH_i))
                                    End If
                                End If

                            Next
                        End If
                    End If
                End If

            End If

            ' Empties OrganizeDimensions from the last index down, so each removal leaves the
            ' lower indexes still to be visited in range; Remove is given the entry's value, not
            ' its index.
            For RowCPH_i = RowDataSource.OrganizeDimensions.StringsCount - 1 To 0 Step -1
                RowDataSource.OrganizeDimensions.Remove(RowDataSource.OrganizeDimensions(RowCPH_i))
            Next
            ' Refills OrganizeDimensions with the new order and builds the same order as one " |
            ' "-joined string, the form that OrganiseDimensionsCollect splits.
            MeasurePosition = ""
            For Each RowS As String In ColumnNewStrings
                RowDataSource.OrganizeDimensions.Add(RowS)
                MeasurePosition = MeasurePosition & RowS & " | "
            Next
            ' Every branch above adds at least one hierarchy or measure entry, so the string is
            ' never empty here, and cutting three characters removes only the trailing separator:
            ' "A | [Measures] | " becomes "A | [Measures]".
            MeasurePosition = MeasurePosition.Substring(0, Len(MeasurePosition) - 3)
            ' The row and column methods both write this one property, so whichever is called last
            ' sets it.
            mvarQueryDesigner.MeasurePosition = MeasurePosition
        End If
    End Sub
    ''' <summary>
    ''' Applies the same reconciliation as PrepareDimensionOrderRows to the column axis. It reads
    ''' mvarColumnDataSource.CPHeirarchies, rewrites ColumnDataSource.OrganizeDimensions, and
    ''' follows the same branch rules and examples.
    ''' </summary>
    Private Sub PrepareDimensionOrderColumns(ByVal ColStrings As CPStrings)
        Dim SwapHierarchiesHave As Boolean
        Dim SwapHierarchiesHaveMeasure As Boolean
        Dim ColsMeasure As Boolean
        Dim ColsMeasureNextField As Boolean
        Dim ColsMeasureLast As Boolean
        Dim ColsMeasureFirst As Boolean

        Dim ColumnNewStrings As CPStrings
        Dim ColStringsBefore As String
        Dim ColStringsNext As String
        Dim ColCPH As CPHeirarchy
        Dim ColCPH_i As Integer
        Dim ColCPH_Pos As Integer
        Dim CPH_ As CPHeirarchy
        Dim RowCPH As CPHeirarchy
        Dim RowCPH_i As Integer
        Dim MeasurePosition As String

        If Not ColStrings Is Nothing Then
            ColumnNewStrings = New CPStrings
            ColStringsBefore = ""
            ColStringsNext = ""
            SwapHierarchiesHave = False
            SwapHierarchiesHaveMeasure = False
            ColsMeasure = False
            ColsMeasureNextField = False
            ColsMeasureLast = False
            ColsMeasureFirst = False
            If ColStrings.Count <= 0 Then
                For Each ColCPH In mvarColumnDataSource.CPHeirarchies
                    ColumnNewStrings.Add(ColCPH.UniqueName)
                Next
                ColumnNewStrings.Add("[Measures]")
            Else
                For ColCPH_i = 0 To ColStrings.Count - 1
                    If ColStrings(ColCPH_i).ToUpper.StartsWith("[Measures]".ToUpper) Then
                        SwapHierarchiesHaveMeasure = True
                        If ColCPH_i = ColStrings.Count - 1 Then
                            ColsMeasureLast = True
                        End If
                        Exit For
                    End If
                Next
                If SwapHierarchiesHaveMeasure = False Then ColStrings.Add("[Measures]")
                ' As for rows: equal counts reorder the current hierarchies and keep only the
                ' measure's relative place.
                If mvarColumnDataSource.CPHeirarchies.Count = ColStrings.Count - 1 Then
                    SwapHierarchiesHave = True
                    ColCPH_Pos = 0

                    For ColCPH_i = 0 To ColStrings.Count - 1
                        If ColStrings(ColCPH_i).ToUpper.StartsWith("[Measures]".ToUpper) Then
                            ColCPH_Pos = ColCPH_i
                            If ColCPH_i = 0 Then
                                ColumnNewStrings.Add(ColStrings(ColCPH_i))
                                For Each RowCPH In mvarColumnDataSource.CPHeirarchies
                                    ColumnNewStrings.Add(RowCPH.UniqueName)
                                Next
                            Else
                                If ColCPH_i = ColStrings.Count - 1 Then
                                    For Each RowCPH In mvarColumnDataSource.CPHeirarchies
                                        ColumnNewStrings.Add(RowCPH.UniqueName)
                                    Next
                                    ColumnNewStrings.Add(ColStrings(ColCPH_i))
                                Else
                                    ColStringsBefore = ColStrings(ColCPH_i - 1)
                                    ColStringsNext = ColStrings(ColCPH_i + 1)
                                    For Each RowCPH In mvarColumnDataSource.CPHeirarchies
                                        ColumnNewStrings.Add(RowCPH.UniqueName)
                                        If RowCPH.UniqueName = ColStringsBefore Then
                                            ColumnNewStrings.Add(ColStrings(ColCPH_i))
                                        End If
                                    Next
                                End If
                            End If
                            Exit For
                        End If
                    Next
                Else
                    ' As for rows: one more hierarchy appends the last entry of CPHeirarchies,
                    ' before "[Measures]" only when the measure was last.
                    If mvarColumnDataSource.CPHeirarchies.Count > ColStrings.Count - 1 Then
                        If ColsMeasureLast = False Then
                            For ColCPH_i = 0 To ColStrings.Count - 1
                                ColumnNewStrings.Add(ColStrings(ColCPH_i))
                            Next

                            ColumnNewStrings.Add(mvarColumnDataSource.CPHeirarchies(mvarColumnDataSource.CPHeirarchies.Count - 1).UniqueName)
                        Else
                            For ColCPH_i = 0 To ColStrings.Count - 2
                                ColumnNewStrings.Add(ColStrings(ColCPH_i))
                            Next

                            ColumnNewStrings.Add(mvarColumnDataSource.CPHeirarchies(mvarColumnDataSource.CPHeirarchies.Count - 1).UniqueName)
                            ColumnNewStrings.Add("[Measures]")
                        End If
                    Else
                        ' As for rows: fewer hierarchies keep measure entries and entries that
                        ' still match a current hierarchy.
                        If mvarColumnDataSource.CPHeirarchies.Count < ColStrings.Count - 1 Then
                            For ColCPH_i = 0 To ColStrings.Count - 1
                                If ColStrings(ColCPH_i).ToUpper.StartsWith("[Measures]".ToUpper) Then
                                    SwapHierarchiesHaveMeasure = True
                                    ColumnNewStrings.Add(ColStrings(ColCPH_i))
                                Else
                                    SwapHierarchiesHaveMeasure = False
                                    For Each CPH_ In mvarColumnDataSource.CPHeirarchies
                                        If CPH_.UniqueName.ToUpper = ColStrings(ColCPH_i).ToUpper Then
                                            SwapHierarchiesHaveMeasure = True
                                            Exit For
                                        End If
                                    Next
                                    If SwapHierarchiesHaveMeasure = True Then
                                        ColumnNewStrings.Add(ColStrings(ColCPH_i))
                                    End If
                                End If

                            Next
                        End If
                    End If
                End If

            End If

            ' Clears the column OrganizeDimensions backwards before refilling it, as in the row
            ' method.
            For RowCPH_i = ColumnDataSource.OrganizeDimensions.StringsCount - 1 To 0 Step -1
                ColumnDataSource.OrganizeDimensions.Remove(ColumnDataSource.OrganizeDimensions(RowCPH_i))
            Next
            MeasurePosition = ""
            For Each RowS As String In ColumnNewStrings
                ColumnDataSource.OrganizeDimensions.Add(RowS)
                MeasurePosition = MeasurePosition & RowS & " | "
            Next
            MeasurePosition = MeasurePosition.Substring(0, Len(MeasurePosition) - 3)
            ' This overwrites any value the row method stored in the same property.
            mvarQueryDesigner.MeasurePosition = MeasurePosition
        End If
    End Sub

    ''' <summary>
    ''' Swaps the set functions between the row and column selectors. It runs when either selector
    ''' has a ParserFunctions list and then returns True, even if an exception was raised and
    ''' swallowed partway. It returns False only when both lists are Nothing.
    ''' </summary>
    Public Function SwapSetFunctions() As Boolean

        If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Or Not QueryColumnFunctionSelector.ParserFunctions Is Nothing Then
            Dim MParserFunctionsRow As ParserFunctions = Nothing
            Dim ColParserFunctionsRow As ParserFunctions = Nothing
            Dim ColRowPosInteger As Integer = 0
            Dim RowManSetFunction As ParserFunction

            Try


                ' MParserFunctionsRow holds the column selector's list and ColParserFunctionsRow
                ' the row selector's. Both references are taken, and both selectors cleared,
                ' before any function is added to either one.
                If Not QueryColumnFunctionSelector.ParserFunctions Is Nothing Then
                    MParserFunctionsRow = QueryColumnFunctionSelector.ParserFunctions
                    QueryColumnFunctionSelector.ClearAllItems(False)
                End If
                If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
                    ColParserFunctionsRow = QueryRowFunctionSelector.ParserFunctions
                    QueryRowFunctionSelector.ClearAllItems(False)
                End If

                ' The former column functions go to the row selector, in their original order.
                If Not MParserFunctionsRow Is Nothing Then
                    If MParserFunctionsRow.Count > 0 Then
                        For ColRowPosInteger = 0 To MParserFunctionsRow.Count - 1
                            QueryRowFunctionSelector.AddSetFunction(MParserFunctionsRow(ColRowPosInteger))
                        Next
                    End If
                End If

                ' The former row functions go to the column selector, in their original order.
                If Not ColParserFunctionsRow Is Nothing Then
                    If ColParserFunctionsRow.Count > 0 Then
                        For ColRowPosInteger = 0 To ColParserFunctionsRow.Count - 1
                            QueryColumnFunctionSelector.AddSetFunction(ColParserFunctionsRow(ColRowPosInteger))
                        Next
                    End If
                End If
            Catch ex As Exception
                ' Any failure is swallowed here, leaving the selectors as far as the swap got, and
                ' the caller still receives True.
                Dim ErrString As String = ""
            End Try
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Looks for a set function named exactly "Contribution", case-sensitively, on the row
    ''' selector, and returns True when one exists. With SkipMessage True the search runs only while
    ''' the row source's MenuUseGenerate is checked; a match unchecks it, sets ToolButtonOrganize's
    ''' image to index 190 of ImageList16 and shows an information message. With SkipMessage False
    ''' the search always runs and changes nothing.
    ''' </summary>
    Public Function IsContributionThenExit(ByVal SkipMessage As Boolean) As Boolean
        Dim RowIValue As Integer

        If SkipMessage = True Then
            If Me.RowDataSource.MenuUseGenerate.Checked = True Then
                RowIValue = 0
                If Not QueryRowFunctionSelector Is Nothing Then
                    If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
                        If Me.QueryRowFunctionSelector.ParserFunctions.Count > 0 Then
                            For RowIValue = 0 To Me.QueryRowFunctionSelector.ParserFunctions.Count - 1
                                If Me.QueryRowFunctionSelector.ParserFunctions(RowIValue).FunctionName = "Contribution" Then
                                    ' Always True in this branch, because the outer test already
                                    ' required it.
                                    If SkipMessage = True Then
                                        Me.RowDataSource.MenuUseGenerate.Checked = False
                                        Me.RowDataSource.ToolButtonOrganize.Image = Me.RowDataSource.ImageList16.Images(190)

                                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_CONTRIBUTION_GENERATE & vbNewLine & My.Resources.CubePlayerLocalization.Z0012_CONTRIBUTION_GENERATE_1 & vbNewLine, _
                                    "CubePlayer", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Information)
                                    End If
                                    ' Returns at the first match, after the message box has been
                                    ' closed.
                                    Return True
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Else
            RowIValue = 0
            If Not Me.QueryRowFunctionSelector Is Nothing Then
                If Not Me.QueryRowFunctionSelector.ParserFunctions Is Nothing Then
                    If Me.QueryRowFunctionSelector.ParserFunctions.Count > 0 Then
                        For RowIValue = 0 To Me.QueryRowFunctionSelector.ParserFunctions.Count - 1
                            If Me.QueryRowFunctionSelector.ParserFunctions(RowIValue).FunctionName = "Contribution" Then
                                ' Never True in this branch, because SkipMessage is False here, so
                                ' a match only returns True.
                                If SkipMessage = True Then
                                    Me.RowDataSource.MenuUseGenerate.Checked = False
                                    Me.RowDataSource.ToolButtonOrganize.Image = Me.RowDataSource.ImageList16.Images(190)

                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_CONTRIBUTION_GENERATE & vbNewLine & My.Resources.CubePlayerLocalization.Z0012_CONTRIBUTION_GENERATE_1 & vbNewLine, _
                                "CubePlayer", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)
                                End If
                                Return True
                            End If
                        Next
                    End If
                End If
            End If
        End If
        ' False when no "Contribution" function was found, or, with SkipMessage True, when
        ' MenuUseGenerate was not checked.
        Return False
    End Function
#End Region

End Class
End Namespace
