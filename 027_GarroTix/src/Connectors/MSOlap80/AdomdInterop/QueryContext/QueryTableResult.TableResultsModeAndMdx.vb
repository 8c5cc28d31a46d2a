' Switches a C1FlexGrid between result display modes and builds several MDX query texts from the
' state this query result shares across its partial files. SetTableResultsMode compares the
' requested mode with the stored mvarResultsMode, reloads the grid data where needed, runs the
' matching drawing method, then autosizes. The property pairs only read and write their backing
' fields. GetQueryWithMembers and ExtractWithMembers hand WithClause to
' CommonRoutines.ExtractWithMembers, one into a new collection and the other into the shared
' QueryWithMembers. The Get…Mdx functions join WithClause, QueryAxisObjects, CubeName and
' WhereClause into "|"-separated tokens and pass the result to CommonRoutines.OptimizeMdxCommand.
#Region "Imports"


Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid
Imports GarroTix.Strings
Imports GarroTix.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Common.ErrorInfo

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region "Declarations"

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Runs Query according to wanted results mode.
        ''' </summary>
        Friend Sub SetTableResultsMode(ByRef MyGridControl As C1FlexGrid, ByVal MyResultsMode As GridResultsModeEnum, Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing,
                                       Optional ByRef MyImageList32Olap As System.Windows.Forms.ImageList = Nothing)
            ' The previous mode is read before it is overwritten below. Only the DATA mode
            ' leaves plain data in the grid, so the calculated modes can be drawn over it
            ' without reloading.
            Dim bDataShowed As Boolean = False
            Select Case Me.mvarResultsMode
                Case GridResultsModeEnum.DATA
                    bDataShowed = True
            End Select
            ' Nothing is redrawn when the requested mode equals the stored one; such a call only
            ' reaches the autosize step below. For example, asking for Rank twice draws rank data
            ' on the first call and only autosizes on the second.
            If Me.mvarResultsMode <> MyResultsMode Then
                ' Both counters go back to zero before any drawing method for the new mode runs,
                ' so the drawing below starts from zero rather than from the previous mode's
                ' values.
                mvarSumRowCount = 0
                mvarSumColumnCount = 0

                ' The new mode is stored before drawing, so the next call reads it as the previous
                ' mode when deciding whether plain data is already in the grid.
                Me.mvarResultsMode = MyResultsMode
                Select Case Me.mvarResultsMode
                    Case GridResultsModeEnum.DATA, GridResultsModeEnum.Original
                        ' Original is the data the full display draws under its headers before the
                        ' chosen view.
                        ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, False)
                    ' This mode always reloads the data, then draws subtotals into the same
                    ' control, which is passed as both grid arguments, and leaves
                    ' IsNormalPlusSubTotalView set to True.
                    Case GridResultsModeEnum.NormalPlusSubTotals
                        ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, False)
                        If Me.IsNormalPlusSubTotalView Then
                            Call Me.ShowQueryResultsSubTotals_test(MyGridControl, MyGridControl, 0, 0)
                        Else
                            Call Me.ShowQueryResultsSubTotals_test(MyGridControl, MyGridControl, 0, 0)
                            Me.IsNormalPlusSubTotalView = True
                        End If
                    Case GridResultsModeEnum.SummaryInRows
                        ' Calculated modes reload the data only when the previous mode was not
                        ' DATA. Switching from DATA to SummaryInRows draws the right-hand summary
                        ' over the loaded grid. Switching from Rank to SummaryInRows reloads first
                        ' so the summary is not drawn over rank output.
                        If Not bDataShowed Then ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                        ShowSummaryRightData(MyGridControl, Nothing)
                    Case GridResultsModeEnum.SummaryInColumns
                        If Not bDataShowed Then ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                        ShowSummaryBottomData(MyGridControl, Nothing)
                    Case GridResultsModeEnum.SummaryInRowsAndColumns
                        If Not bDataShowed Then ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                        ShowSummaryBothData(MyGridControl, Nothing)
                    Case GridResultsModeEnum.PercentageInSet
                        ' Both percentage modes pass False as the second argument of
                        ' ShowQueryResultsData. Every other calculated mode passes True.
                        If Not bDataShowed Then ShowQueryResultsData(MyGridControl, False, MyImageList16Olap, MyImageList32Olap, True)
                        ShowPercentInSetData(MyGridControl, Nothing)
                    Case GridResultsModeEnum.PercentInSeries
                        If Not bDataShowed Then ShowQueryResultsData(MyGridControl, False, MyImageList16Olap, MyImageList32Olap, True)
                        ShowPercentInSeriesData(MyGridControl, Nothing)
                    ' Max_Min and Difference take only the grid. The other drawing methods also
                    ' take a second argument, which is passed here as Nothing.
                    Case GridResultsModeEnum.Max_Min
                        If Not bDataShowed Then ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                        ShowMaxMinData(MyGridControl)
                    Case GridResultsModeEnum.Difference
                        If Not bDataShowed Then ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                        ShowDifferenceData(MyGridControl)
                    Case GridResultsModeEnum.Average
                        If Not bDataShowed Then ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                        ShowAverageData(MyGridControl, Nothing)
                    Case GridResultsModeEnum.Rank
                        If Not bDataShowed Then ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                        ShowRankData(MyGridControl, Nothing)
                    Case GridResultsModeEnum.Dissipation
                        If Not bDataShowed Then ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                        ShowDissipationInSet(MyGridControl, Nothing)
                End Select
            End If
            ' Autosizing runs even when the mode did not change. Only None skips it.
            If MyResultsMode <> GridResultsModeEnum.None Then
                AutoSizeRandC(MyGridControl)
            End If

        End Sub

        ''' <summary>
        ''' Plain flag stored in bGraphColorSchemaUserDefined. Nothing else in this file reads it or
        ''' changes it.
        ''' </summary>
        Public Property GraphColorSchemaUserDefined() As Boolean
            Get
                Return bGraphColorSchemaUserDefined
            End Get
            Set(ByVal value As Boolean)
                bGraphColorSchemaUserDefined = value
            End Set
        End Property

        Public Property GraphColorSchemaName() As String Implements ITableResult.GraphColorSchemaName
            Get
                Return sGraphColorSchemaName
            End Get
            Set(ByVal value As String)
                sGraphColorSchemaName = value
            End Set
        End Property

        ''' <summary>
        ''' The getter hands back the stored dictionary reference itself, so a caller that edits the
        ''' returned dictionary changes the schema this result holds.
        ''' </summary>
        Public Property GraphColorSchema() As Dictionary(Of Integer, Color) Implements ITableResult.GraphColorSchema
            Get
                Return mvarGraphColorSchema
            End Get
            Set(ByVal value As Dictionary(Of Integer, Color))
                mvarGraphColorSchema = value
            End Set
        End Property

        ''' <summary>
        ''' ColumnWrap and RowWrap pass strings straight through to their backing fields without
        ''' checking them.
        ''' </summary>
        Public Property ColumnWrap() As String
            Get
                Return bColumnWrap
            End Get
            Set(ByVal value As String)
                bColumnWrap = value
            End Set
        End Property

        Public Property RowWrap() As String
            Get
                Return bRowWrap
            End Get
            Set(ByVal value As String)
                bRowWrap = value
            End Set
        End Property

        ''' <summary>
        ''' This function extracts WithClause regions for Selected Cube
        ''' </summary>
        ''' <returns>Returns a QueryWithMembers Collection.</returns>
        ''' <remarks>It is taken out of ExtractWithClause to increase performance. 2007.10.23</remarks>
        Friend Function GetQueryWithMembers() As QueryWithMembers
            ' A new collection is built on every call, so the shared QueryWithMembers collection
            ' is never touched here.
            Dim obj As New QueryWithMembers
            ' An empty WithClause returns the empty collection without calling the parser.
            If WithClause = "" Then
                Return obj
            End If

            CommonRoutines.ExtractWithMembers(Me.mvarSelectedCube, obj, WithClause)

            Return obj
        End Function

        ''' <summary>
        ''' This function extracts current With regions of Selected Cube and set it to its QueryWithMembers Collection
        ''' </summary>
        ''' <remarks>It is taken out of ExtractWithClause to increase performance. 2007.10.23</remarks>
        Friend Sub ExtractWithMembers()
            ' The shared collection is emptied first so repeated calls do not add the same WITH
            ' members twice.
            If Me.QueryWithMembers.Count > 0 Then
                Me.QueryWithMembers.Clear()
            End If
            ' Clearing happens before this check, so an empty WithClause leaves QueryWithMembers
            ' empty rather than holding stale members.
            If WithClause = "" Then
                Exit Sub
            End If

            CommonRoutines.ExtractWithMembers(Me.mvarSelectedCube, Me.QueryWithMembers, WithClause)
        End Sub

        ''' <summary>
        ''' Builds a query that places MySet on the axis chosen by MyIndex and crosses it with that
        ''' axis's existing set. MyDimensionPosition 0 puts MySet first and 1 puts it second; only
        ''' these two values are handled. For example, with axis 0 text "A", MySet "B" and position
        ''' 1, the column case emits "CrossJoin|(|{|A|}|,|{|B|}|)|". If an exception is raised, the
        ''' text gathered so far is returned.
        ''' </summary>
        Function GetAddDimensionMdx(ByRef MyHierarchy As Heirarchy, ByVal MySet As String, ByVal MyWithMemberExpression As String, ByVal MyIndex As TableAxisIndexEnum, Optional ByVal MyNonEmptyOnRow As Boolean = False, Optional ByVal MyDimensionPosition As Integer = 1) As String
            Dim ResultString As String = ""
            Dim sRow As String = ""
            Dim sWhereClause As String = ""

            Try
                ' When both WithClause and MyWithMemberExpression are present, the combined WITH
                ' text is passed through GetWithMdx. When only the expression exists, it becomes
                ' the WITH section as it stands.
                If WithClause <> "" Then
                    ResultString += "WITH|" + WithClause + "|"
                    If MyWithMemberExpression <> "" Then
                        ResultString += MyWithMemberExpression + "|"
                        ResultString = GetWithMdx(ResultString)
                    End If
                Else
                    If MyWithMemberExpression <> "" Then
                        ResultString += "WITH|" + MyWithMemberExpression + "|"
                    End If
                End If
                ResultString += "SELECT|"
                Select Case MyIndex
                    Case TableAxisIndexEnum.ColumnAxis
                        ' The Then branch is empty on purpose, so NON EMPTY is emitted only when
                        ' IsNonEmptyDefinedOnColumn is set.
                        If Not Me.IsNonEmptyDefinedOnColumn Then
                        Else
                            ResultString += "NON EMPTY|"
                        End If
                        ' With at least one axis object, MySet is crossed with axis 0's set,
                        ' written without dimension properties. The properties are added back
                        ' once, after the CrossJoin.
                        If Me.QueryAxisObjects.Count > 0 Then
                            'Bu kod effect ediyor buna dikkat !!!
                            Select Case MyDimensionPosition
                                Case 0
                                    ResultString += "CrossJoin|"
                                    ResultString += "(|"
                                    ResultString += "{|"
                                    ResultString += MySet + "|"
                                    ResultString += "}|"
                                    ResultString += ",|"
                                    ResultString += "{|"
                                    ResultString += Me.QueryAxisObjects(0).NoDimensionPropertiesString + "|"
                                    ResultString += "}|"
                                    ResultString += ")|"
                                Case 1
                                    ResultString += "CrossJoin|"
                                    ResultString += "(|"
                                    ResultString += "{|"
                                    ResultString += Me.QueryAxisObjects(0).NoDimensionPropertiesString + "|"
                                    ResultString += "}|"
                                    ResultString += ",|"
                                    ResultString += "{|"
                                    ResultString += MySet + "|"
                                    ResultString += "}|"
                                    ResultString += ")|"
                            End Select
                            'Bu kod effect ediyor buna dikkat !!!

                            sRow += Me.QueryAxisObjects(0).DimensionPropertiesString(True)
                            ' sRow holds axis 0's dimension properties. When it is empty, no
                            ' DIMENSION PROPERTIES clause is written.
                            If Not sRow = "" Then
                                ResultString += "DIMENSION PROPERTIES|"
                                ResultString += sRow + "|"
                            End If
                            ResultString += "ON AXIS(0)|"
                        Else
                            ' With no axis objects, MySet alone becomes axis 0.
                            ResultString += "{|"
                            ResultString += MySet + "|"
                            ResultString += "}|"
                            ResultString += "ON AXIS(0)|"
                        End If

                        ' In the column case the row axis is copied as its existing AxisClause,
                        ' unchanged.
                        If Me.QueryAxisObjects.Count > 1 Then
                            ResultString += ",|"
                            ResultString += Me.QueryAxisObjects(1).AxisClause + "|"
                            ResultString += "ON AXIS(1)|"
                        End If
                        ResultString += "FROM|"
                        ResultString += Me.CubeName + "|"
                        If Me.WhereClause <> "" Then
                            sWhereClause = Me.GetWhereClause(MyHierarchy)
                            'Bu satır MyHierarchy parametresi kullanılıp kullanılmadığına bakılmadan eklendi. Ekstra memory harcıyor.
                            sWhereClause = Me.WhereClause 'Why not?'cause we have list of measures and related slicers
                            ' The slicer is wrapped as "( … )" inside the WHERE token. The text
                            ' used is WhereClause itself, not the value GetWhereClause returned.
                            If Me.WhereClause <> "" AndAlso sWhereClause <> "" Then
                                ResultString += "WHERE|( " + sWhereClause + " )"
                            End If
                        End If

                        ' OptimizeMdxCommand runs before the cell properties are appended further
                        ' down, so that clause is not passed through it.
                        ResultString = CommonRoutines.OptimizeMdxCommand(ResultString)

                    Case TableAxisIndexEnum.RowAxis
                        ' Row case: axis 0 is copied unchanged and MySet is crossed into axis 1
                        ' instead.
                        If Me.QueryAxisObjects.Count > 0 Then
                            ResultString += Me.QueryAxisObjects(0).AxisClause + "|"
                            ResultString += "ON AXIS(0)|"
                        End If
                        If Me.QueryAxisObjects.Count > 1 Then
                            ResultString += ",|"

                            ' Here NON EMPTY depends on IsNonEmptyDefinedOnRow. In the Else branch
                            ' below it depends on the MyNonEmptyOnRow parameter.
                            If Me.IsNonEmptyDefinedOnRow Then
                                ResultString += "NON EMPTY|"
                            End If

                            Select Case MyDimensionPosition
                                Case 0
                                    ResultString += "CrossJoin|"
                                    ResultString += "(|"
                                    ResultString += "{|"
                                    ResultString += MySet + "|"
                                    ResultString += "}|"
                                    ResultString += ",|"
                                    ResultString += "{|"
                                    ResultString += Me.QueryAxisObjects(1).NoDimensionPropertiesString + "|"
                                    ResultString += "}|"
                                    ResultString += ")|"
                                Case 1
                                    ResultString += "CrossJoin|"
                                    ResultString += "(|"
                                    ResultString += "{|"
                                    ResultString += Me.QueryAxisObjects(1).NoDimensionPropertiesString + "|"
                                    ResultString += "}|"
                                    ResultString += ",|"
                                    ResultString += "{|"
                                    ResultString += MySet + "|"
                                    ResultString += "}|"
                                    ResultString += ")|"
                            End Select

                            sRow += Me.QueryAxisObjects(1).DimensionPropertiesString(True)
                            If Not sRow = "" Then
                                ResultString += "DIMENSION PROPERTIES|"
                                ResultString += sRow + "|"
                            End If
                            ResultString += "ON AXIS(1)|"
                        Else
                            ' Without a second axis object, MySet alone becomes axis 1. The
                            ' leading ",|" separates it from axis 0.
                            ResultString += ",|"
                            If MyNonEmptyOnRow Then
                                ResultString += "NON EMPTY|"
                            End If
                            ResultString += "{|"
                            ResultString += MySet + "|"
                            ResultString += "}|"
                            ResultString += "ON AXIS(1)|"
                        End If

                        ResultString += "FROM|"
                        ResultString += Me.CubeName + "|"
                        If Me.WhereClause <> "" Then
                            sWhereClause = Me.GetWhereClause(MyHierarchy)
                            'Bu satır MyHierarchy parametresi kullanılıp kullanılmadığına bakılmadan eklendi. Ekstra memory harcıyor.
                            sWhereClause = Me.WhereClause  'Why not?'cause we have list of measures and related slicers
                            If Me.WhereClause <> "" AndAlso sWhereClause <> "" Then
                                ResultString += "WHERE|( " + sWhereClause + " )"
                            End If
                        End If

                        ResultString = CommonRoutines.OptimizeMdxCommand(ResultString)
                End Select
                ' CELL PROPERTIES is the final part of the text and is added for either axis
                ' choice, after the optimized query.
                If CellPropertiesClause <> "" Then
                    ResultString += "CELL PROPERTIES|" + Me.CellPropertiesClause
                End If

            Catch ex As Exception
            End Try

            Return ResultString
        End Function

        ''' <summary>
        ''' Checks WHERE clause if Filter Axis does not exist but user defined
        ''' </summary>
        ''' <returns>Returns a Boolean Value. If False is returned something is wrong</returns>
        Function CheckWHEREwhenFilterAxisDoesNotExist(ByVal Myhierarchy As Heirarchy, ByVal myWhereClause As String) As Boolean
            ' The check runs only when the current CellSet has no filter axis. When a filter axis
            ' exists, True is returned at once.
            If CellSet.FilterAxis Is Nothing Then
                Dim sClause As String = ""
                If Not myWhereClause = "" Then
                    sClause = Trim(myWhereClause)
                    ' Outer parentheses are stripped pair by pair, trimming after each pass. For
                    ' example, "(( [Time].[2001] ))" becomes "( [Time].[2001] )" and then
                    ' "[Time].[2001]". "()" becomes "", which ends the loop.
                    While sClause.StartsWith("(") AndAlso sClause.EndsWith(")")
                        If sClause.Length > 1 Then
                            sClause = sClause.Substring(1, sClause.Length - 2)
                        End If
                        sClause = sClause.Trim
                    End While
                    ' The match is a case-insensitive substring test on the hierarchy's unique
                    ' name, so the name found anywhere inside the slicer counts.
                    If sClause.ToUpper.Contains(Myhierarchy.UniqueName.ToUpper) Then
                        Dim sMessageString As String = ""
                        sMessageString = Global.GarroTix.My.Resources.CubePlayerLocalization.Z0040_FILTER_AXIS_PROBLEM + vbNewLine + vbNewLine + _
                                         "                    " + Myhierarchy.UniqueName + vbNewLine + vbNewLine + Global.GarroTix.My.Resources.CubePlayerLocalization.Z0040_FILTER_AXIS_PROBLEM_1 + "." + vbNewLine + _
                                         Global.GarroTix.My.Resources.CubePlayerLocalization.Z0035_DB_DROP_QUERY111 + "?"
                        ' Only a No answer returns False. A Yes answer, or any case that reaches
                        ' no prompt, returns True.
                        If MessageBox.Show(sMessageString, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                            Return False
                        End If
                    End If
                End If
            End If
            Return True
        End Function

        'Bu sub Burada kullanılmıyor, nerede kullanılıyorsa View daki query cümlecikleri kullanılmalıdır.
        Public Function GetReportServiceMdx(ByRef MyColumnHierarchies As CPStrings, ByRef MyRowHierarchies As CPStrings) As String

            Dim ResultString As String = ""
            Dim iIndex As Integer
            Dim sRow As String = ""
            Dim sTemp As String = ""
            Try

                ' Builds a query with every query measure listed in one set on axis 0 and the
                ' dimension axes folded into axis 1.
                If WithClause <> "" Then
                    ResultString += "WITH|" + WithClause + "|"
                End If
                ResultString += "SELECT|"

                If IsNonEmptyDefinedOnColumn Then
                    ResultString += "NON EMPTY|"
                End If
                ' With no measures the function returns "", even though the WITH and SELECT parts
                ' were already started.
                If Me.QueryMeasures Is Nothing Then
                    Return ""
                End If
                If Me.QueryMeasures.Count <= 0 Then
                    Return ""
                End If

                Dim sMeasures As String = ""
                Dim mQueryMeasure As QueryMeasure
                ' Measure names are joined with ",|", so each comma becomes its own token. For
                ' example, two measures M1 and M2 give "{|M1,|M2|}|".
                For Each mQueryMeasure In QueryMeasures
                    If sMeasures <> "" Then
                        sMeasures += ",|"
                    End If
                    sMeasures += mQueryMeasure.MeasureName
                Next
                ResultString += "{|"
                ResultString += sMeasures + "|"
                ResultString += "}|"
                ResultString += "ON AXIS(0)|"

                ' The hierarchy lists go to ExtractColumnDimensions and ExtractRowDimensions only
                ' when the matching axis object exists. Their counts are read after those calls.
                If Me.QueryAxisObjects.Count > 0 Then
                    Me.ExtractColumnDimensions(MyColumnHierarchies, False)
                End If
                If Me.QueryAxisObjects.Count > 1 Then
                    Me.ExtractRowDimensions(MyRowHierarchies, False)
                End If
                ' When both lists are non-empty, both dimension axes are crossed into a single
                ' axis 1. MeasuresAxisPosition decides which side is narrowed by Extract to its
                ' hierarchy list.
                If MyColumnHierarchies.Count > 0 AndAlso MyRowHierarchies.Count > 0 Then
                    ResultString += ",|"

                    If Me.IsNonEmptyDefinedOnRow Then
                        ResultString += "NON EMPTY|"
                    End If

                    ResultString += "CrossJoin|"
                    ResultString += "(|"
                    Select Case Me.MeasuresAxisPosition
                        Case 0
                            ResultString += Me.QueryAxisObjects(1).NoDimensionPropertiesString + "|"
                            sRow += Me.QueryAxisObjects(1).DimensionPropertiesString(True)
                        Case 1
                            ResultString += "Extract|"
                            ResultString += "(|"
                            ResultString += Me.QueryAxisObjects(1).NoDimensionPropertiesString + "|"
                            sRow += Me.QueryAxisObjects(1).DimensionPropertiesString(True)
                            ResultString += ",|"
                            sTemp = ""
                            ' Hierarchy names are joined with plain commas into one token. For
                            ' example, "[A].[A]" and "[B].[B]" give "[A].[A],[B].[B]|".
                            For iIndex = 0 To MyRowHierarchies.Count - 1
                                If sTemp <> "" Then
                                    sTemp += ","
                                End If
                                sTemp += MyRowHierarchies(iIndex)
                            Next
                            ResultString += sTemp + "|"
                            ResultString += ")|"
                    End Select

                    ResultString += ",|"

                    Select Case Me.MeasuresAxisPosition
                        Case 0
                            ResultString += "Extract|"
                            ResultString += "(|"
                            ResultString += Me.QueryAxisObjects(0).NoDimensionPropertiesString + "|"
                            sRow += Me.QueryAxisObjects(0).DimensionPropertiesString(True)
                            ResultString += ",|"
                            sTemp = ""
                            For iIndex = 0 To MyColumnHierarchies.Count - 1
                                If sTemp <> "" Then
                                    sTemp += ","
                                End If
                                sTemp += MyColumnHierarchies(iIndex)
                            Next
                            ResultString += sTemp + "|"
                            ResultString += ")|"
                            ' This second ")|" closes the CrossJoin opened above, after the
                            ' Extract's own ")|".
                            ResultString += ")|"

                            ' MEMBER_CAPTION and MEMBER_UNIQUE_NAME are added only when at least
                            ' one dimension property was gathered.
                            If Not sRow = "" Then
                                sRow += ",|"
                                sRow += "MEMBER_CAPTION,|"
                                sRow += "MEMBER_UNIQUE_NAME|"
                            End If
                            If Not sRow = "" Then
                                ResultString += "DIMENSION PROPERTIES|"
                                ResultString += sRow + "|"
                            End If
                        Case 1
                            ResultString += Me.QueryAxisObjects(0).NoDimensionPropertiesString + "|"
                            sRow += Me.QueryAxisObjects(0).DimensionPropertiesString(True)
                            ResultString += ")|"

                            If Not sRow = "" Then
                                sRow += ",|"
                                sRow += "MEMBER_CAPTION,|"
                                sRow += "MEMBER_UNIQUE_NAME|"
                            End If
                            If Not sRow = "" Then
                                ResultString += "DIMENSION PROPERTIES|"
                                ResultString += sRow + "|"
                            End If
                    End Select

                    ResultString += "ON AXIS(1)|"
                Else
                    ' Only one side is non-empty here. Its set is written as axis 1, and with
                    ' position 0 that side goes through GetDimensionPropertyClause with the
                    ' caption and unique-name suffix.
                    If MyColumnHierarchies.Count > 0 Then
                        ResultString += ",|"
                        Select Case Me.MeasuresAxisPosition
                            Case 0
                                If Me.IsNonEmptyDefinedOnColumn Then
                                    ResultString += "NON EMPTY|"
                                End If
                                ResultString += "Extract|"
                                ResultString += "(|"
                                ResultString += Me.QueryAxisObjects(0).NoDimensionPropertiesString + "|"
                                sRow += Me.QueryAxisObjects(0).DimensionPropertiesString(True)
                                ResultString += ",|"
                                sTemp = ""
                                For iIndex = 0 To MyColumnHierarchies.Count - 1
                                    If sTemp <> "" Then
                                        sTemp += ","
                                    End If
                                    sTemp += MyColumnHierarchies(iIndex)
                                Next
                                ResultString += sTemp + "|"
                                ResultString += ")|"
                                If Not sRow = "" Then
                                    ResultString += CommonRoutines.GetDimensionPropertyClause(sRow, MyColumnHierarchies, ",MEMBER_CAPTION,MEMBER_UNIQUE_NAME")
                                End If
                            Case 1
                                ResultString += Me.QueryAxisObjects(0).AxisClause + "|"
                        End Select
                        ResultString += "ON AXIS(1)|"
                    End If
                    ' With position 0 the row axis is copied as its AxisClause. With position 1 it
                    ' is narrowed by Extract to MyRowHierarchies.
                    If MyRowHierarchies.Count > 0 Then
                        ResultString += ",|"

                        Select Case Me.MeasuresAxisPosition
                            Case 0
                                ResultString += Me.QueryAxisObjects(1).AxisClause + "|"
                            Case 1
                                If Me.IsNonEmptyDefinedOnRow Then
                                    ResultString += "NON EMPTY|"
                                End If
                                ResultString += "Extract|"
                                ResultString += "(|"
                                ResultString += Me.QueryAxisObjects(1).NoDimensionPropertiesString + "|"
                                sRow += Me.QueryAxisObjects(1).DimensionPropertiesString(True)
                                ResultString += ",|"
                                sTemp = ""
                                For iIndex = 0 To MyRowHierarchies.Count - 1
                                    If sTemp <> "" Then
                                        sTemp += ","
                                    End If
                                    sTemp += MyRowHierarchies(iIndex)
                                Next
                                ResultString += sTemp + "|"
                                ResultString += ")|"
                                If Not sRow = "" Then
                                    ResultString += CommonRoutines.GetDimensionPropertyClause(sRow, MyRowHierarchies, ",MEMBER_CAPTION,MEMBER_UNIQUE_NAME")
                                End If
                        End Select
                        ResultString += "ON AXIS(1)|"
                    End If
                End If

                ResultString += "FROM|"
                ResultString += Me.CubeName + "|"

                ' The slicer is appended as it stands, without the parentheses GetAddDimensionMdx
                ' adds.
                If Me.WhereClause <> "" Then
                    ResultString += "WHERE|" + Me.WhereClause    'Why not?'cause we have list of measures and related slicers
                End If

                ResultString = CommonRoutines.OptimizeMdxCommand(ResultString)

            Catch ex As Exception
                ' Any exception during building returns an empty string rather than partial text.
                ResultString = ""
            End Try

            Return ResultString

        End Function

        ''' <summary>
        ''' Generates a MDX string using Column Hierarchies only
        ''' </summary>
        Public Function GetColumnDimensionMdx(ByRef MyHeirarchies As CPStrings) As String

            ' Builds a query whose axis 0 keeps only the hierarchies in MyHeirarchies, through
            ' Extract, while axis 1 is copied unchanged. If an exception is raised, the text
            ' gathered so far is returned.
            Dim ResultString As String = ""
            Dim iIndex As Integer
            Dim sRow As String = ""
            Dim sTemp As String = ""
            Try

                If WithClause <> "" Then
                    ResultString += "WITH|" + WithClause + "|"
                End If
                ResultString += "SELECT|"

                If IsNonEmptyDefinedOnColumn Then
                    ResultString += "NON EMPTY|"
                End If
                If Me.QueryAxisObjects.Count > 0 Then
                    ResultString += "Extract|"
                    ResultString += "(|"
                    ResultString += Me.QueryAxisObjects(0).NoDimensionPropertiesString + "|"

                    'burada properties setleniyor
                    sRow += Me.QueryAxisObjects(0).DimensionPropertiesString(True)
                    ResultString += ",|"

                    sTemp = ""
                    ' Names are joined with plain commas into a single token. An empty list yields
                    ' an empty token between the ",|" and the ")|".
                    For iIndex = 0 To MyHeirarchies.Count - 1
                        If sTemp <> "" Then
                            sTemp += ","
                        End If
                        sTemp += MyHeirarchies(iIndex)
                    Next

                    ResultString += sTemp + "|"
                    ResultString += ")|"

                    If Not sRow = "" Then
                        ' Unlike the report query, no caption or unique-name suffix is passed to
                        ' GetDimensionPropertyClause here.
                        ResultString += CommonRoutines.GetDimensionPropertyClause(sRow, MyHeirarchies, "")
                    End If
                    ResultString += "ON AXIS(0)|"
                End If

                ' A second axis object, when present, is copied unchanged as axis 1.
                If Me.QueryAxisObjects.Count > 1 Then
                    ResultString += ",|"
                    ResultString += Me.QueryAxisObjects(1).AxisClause + "|"
                    ResultString += "ON AXIS(1)|"
                End If

                ResultString += "FROM|"
                ResultString += Me.CubeName + "|"

                ' The slicer is appended without added parentheses, and OptimizeMdxCommand runs
                ' last.
                If WhereClause <> "" Then
                    ResultString += "WHERE|" + Me.WhereClause
                End If
                ResultString = CommonRoutines.OptimizeMdxCommand(ResultString)

            Catch ex As Exception
            End Try

            Return ResultString

        End Function

        ''' <summary>
        ''' Generates a MDX string using rowhierarchies only
        ''' </summary>
        Public Function GetRowDimensionMdx(ByRef MyHeirarchies As CPStrings) As String
            ' Mirror of GetColumnDimensionMdx for axis 1. Axis 0 is copied unchanged and axis 1 is
            ' narrowed by Extract to MyHeirarchies.
            Dim ResultString As String = ""
            Dim iIndex As Integer
            Dim sRow As String = ""
            Dim sTemp As String = ""
            Try

                If WithClause <> "" Then
                    ResultString += "WITH|" + WithClause + "|"
                End If
                ResultString += "SELECT|"

                ' Axis 0 is read without checking how many axis objects there are. With none, the
                ' exception is caught and "" is returned.
                ResultString += Me.QueryAxisObjects(0).AxisClause + "|"
                ResultString += "ON AXIS(0)"
                ' The row axis is added only when CPRowQueryHierarchies holds at least one entry.
                ' Otherwise the query has axis 0 only.
                If CPRowQueryHierarchies.Count > 0 Then
                    ResultString += ",|"
                    If IsNonEmptyDefinedOnRow Then
                        ResultString += "NON EMPTY|"
                    End If
                    ' NON EMPTY comes before Extract only when IsNonEmptyDefinedOnRow is set. The
                    ' Extract is built from axis 1's set without dimension properties.
                    ResultString += "Extract|"
                    ResultString += "(|"

                    ResultString += Me.QueryAxisObjects(1).NoDimensionPropertiesString + "|"
                    sRow += Me.QueryAxisObjects(1).DimensionPropertiesString(True)
                    ResultString += ",|"
                    sTemp = ""
                    For iIndex = 0 To MyHeirarchies.Count - 1
                        If sTemp <> "" Then
                            sTemp += ","
                        End If

                        sTemp += MyHeirarchies(iIndex)

                    Next

                    ResultString += sTemp + "|"
                    ResultString += ")|"
                    ' Dimension properties of axis 1 are added through GetDimensionPropertyClause
                    ' with no extra suffix, and only when at least one was gathered.
                    If Not sRow = "" Then
                        ResultString += CommonRoutines.GetDimensionPropertyClause(sRow, MyHeirarchies, "")
                    End If
                    ResultString += "ON AXIS(1)|"

                End If
                ResultString += "FROM|"
                ResultString += Me.CubeName + "|"

                If WhereClause <> "" Then
                    ResultString += "WHERE|" + Me.WhereClause  'Why not?'cause we have list of measures and related slicers
                End If

                ResultString = CommonRoutines.OptimizeMdxCommand(ResultString)


            Catch ex As Exception
                ' Any failure, including a missing axis object, returns an empty string.
                ResultString = ""

            End Try

            Return ResultString


        End Function
#End Region

    End Class

End Namespace
