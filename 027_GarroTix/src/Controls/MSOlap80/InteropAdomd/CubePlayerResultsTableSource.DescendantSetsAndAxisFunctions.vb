' Builds MDX text for descendant ("best"/"worst") member sets and for row or column axis functions
' in the cube player's results table, then runs the rebuilt query. The three string builders share
' one shape: keep the clicked member's hierarchy on an axis, minus that member, and add the top or
' bottom N of its descendants at a given level. The two builders that take an ADOMD member read
' the measure and drill-down members from the cell under the mouse (mvarMouseRow/mvarMouseCol).
' OnExecuteRowFunction and OnExecuteColumnFunction start from the current result, or from a base
' query stored under "TableOperationsBaseMDX" when table operations exist. They let the
' ParserFunction rewrite one axis, rebuild WITH/SELECT/FROM/WHERE, and may store the new query
' back under that key before ExecuteInternalQuery runs it.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Common.Tooltips
Imports GarroTix.WinForms.Drawing
Imports System.Windows.Forms
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ExportTypes

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsTableSource
    Inherits CubePlayerTableSource


    ''' <summary>
    ''' Returns a set fragment of the form Hierarchize({Filter(Extract(axis, hierarchy), NOT
    ''' hierarchy.CurrentMember IS member), TopCount(Descendants(member, level, SELF), count,
    ''' tuple)}), with each token followed by the | marker used by the query builders in this class.
    ''' It returns an empty string when no measure can be found for the cell under the mouse.
    ''' </summary>
    Private Function GetDescendantMemberBestString(ByRef MyAxis As QueryAxisObject, MyCellMember As Microsoft.AnalysisServices.AdomdClient.Member, _
                                                   ByVal MyLevel As String, MyCount As Integer) As String
        Dim ReturnValue As String = ""

        Dim mvarMemberSQLString As String
        Dim mvarMeasure As QueryMeasure = Nothing

        ' Any exception from the measure lookup is swallowed, so a failed lookup leaves
        ' mvarMeasure as Nothing and takes the same early exit as a cell with no measure.
        Try
            mvarMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, mvarMouseRow, mvarMouseCol)
        Catch ex As Exception

        End Try


        ' Without a measure there is nothing to rank descendants by, so the caller gets an empty
        ' string rather than partial MDX.
        If mvarMeasure Is Nothing Then
            Return ""
        End If

        ReturnValue &= "Hierarchize|"
        ReturnValue &= "(|"
        ReturnValue &= "{|"
        ReturnValue &= "Filter|"
        ReturnValue &= "(|"
        ReturnValue &= "Extract|"
        ReturnValue &= "(|"
        ' Extract reduces the full axis set (without DIMENSION PROPERTIES) to the tuples of the
        ' clicked member's hierarchy, so other hierarchies nested on the axis are dropped from
        ' this part.
        ReturnValue &= MyAxis.NoDimensionPropertiesString & "|"
        ReturnValue &= ",|"
        ReturnValue &= QueryTableResult.SelectedCube.GetParentHeirarchyUniqueName(MyCellMember) & "|"
        ReturnValue &= ")|"
        ReturnValue &= ",|"
        ' The Filter removes the clicked member itself, so it is replaced by its descendants
        ' instead of appearing twice.
        ReturnValue &= "NOT " & QueryTableResult.SelectedCube.GetParentHeirarchyUniqueName(MyCellMember) & _
                      ".CurrentMember IS  " & MyCellMember.UniqueName & "|"
        ReturnValue &= ")|"
        ReturnValue &= ",|"



        mvarMemberSQLString = ""
        ' The ranking tuple is built from the drill-down elements at the mouse column when the
        ' member sits on the column axis, or at the mouse row when it sits on the rows. For
        ' example, [Time].[2010] and [Region].[North] give "[Time].[2010],[Region].[North]". Any
        ' other axis value leaves the list empty.
        Select Case GetTableAxisIndex(MyCellMember)
            Case TableAxisIndexEnum.tiColumnIndex
                Dim mvarMembers As QueryAdomdCellMembers = QueryTableResult.GetFastDrillDownColumnElements(GridQueryControl, mvarMouseCol)
                If Not mvarMembers Is Nothing AndAlso mvarMembers.Count > 0 Then
                    For Each mvarMember As Microsoft.AnalysisServices.AdomdClient.Member In mvarMembers
                        If mvarMemberSQLString <> "" Then mvarMemberSQLString &= ","
                        mvarMemberSQLString &= mvarMember.UniqueName
                    Next
                End If

            Case TableAxisIndexEnum.tiRowIndex
                Dim mvarMembers As QueryAdomdCellMembers = QueryTableResult.GetFastDrillDownRowElements(GridQueryControl, mvarMouseRow)
                If Not mvarMembers Is Nothing AndAlso mvarMembers.Count > 0 Then
                    For Each mvarMember As Microsoft.AnalysisServices.AdomdClient.Member In mvarMembers
                        If mvarMemberSQLString <> "" Then mvarMemberSQLString &= ","
                        mvarMemberSQLString &= mvarMember.UniqueName
                    Next
                End If

        End Select

        ' The measure always closes the tuple. With no members the tuple is the measure alone,
        ' e.g. "([Measures].[Sales])".
        If mvarMemberSQLString <> "" Then mvarMemberSQLString &= ","
        mvarMemberSQLString &= mvarMeasure.MeasureName

        ReturnValue &= "TopCount|"
        ReturnValue &= "(|"
        ' SELF returns only the members at MyLevel, not the levels between the clicked member and
        ' that level.
        ReturnValue &= "Descendants (" & MyCellMember.UniqueName & "," & MyLevel & ",SELF )|"
        ReturnValue &= ",|"
        ReturnValue &= MyCount.ToString & "|"
        ReturnValue &= ",|"
        ' The parenthesised list forms one tuple, so TopCount ranks each descendant by the value
        ' at that exact cell coordinate.
        ReturnValue &= "(" & mvarMemberSQLString & ")|"
        ReturnValue &= ")|"
        ReturnValue &= "}|"
        ReturnValue &= ")|"


        Return ReturnValue

    End Function

    ''' <summary>
    ''' Parser-member overload of the BottomCount builder. The hierarchy name, axis and measure come
    ''' from the parser member and the QueryTableCell instead of the grid under the mouse, so there
    ''' is no early empty return.
    ''' </summary>
    Private Function GetDescendantMemberWorstString(ByRef MyAxis As QueryAxisObject, _
                                                    MyCellMember As QueryTableParserMember, ByVal MyLevel As String, _
                                                    MyCount As Integer, ByRef MyMember As QueryTableCell) As String

        Dim ReturnValue As String = ""

        ReturnValue &= "Hierarchize|"
        ReturnValue &= "(|"
        ReturnValue &= "{|"
        ReturnValue &= "Filter|"
        ReturnValue &= "(|"
        ReturnValue &= "Extract|"
        ReturnValue &= "(|"
        ReturnValue &= MyAxis.NoDimensionPropertiesString & "|"
        ReturnValue &= ",|"
        ReturnValue &= MyCellMember.HierarchyUniqueName & "|"
        ReturnValue &= ")|"
        ReturnValue &= ",|"
        ReturnValue &= "NOT " & MyCellMember.HierarchyUniqueName & _
              ".CurrentMember IS  " & MyCellMember.UniqueName & "|"
        ReturnValue &= ")|"
        ReturnValue &= ",|"

        ' CellMembers is read as Object and used only when its runtime type is exactly
        ' QueryTableParserMembers. A subclass or any other type leaves the tuple with only the
        ' measure.
        Dim mvarCm As Object = MyMember.CellMembers
        Dim mvarMemberSQLString As String = ""
        ' Unlike the ADOMD overloads, this one takes the cell's members from the opposite axis. A
        ' column member is ranked by the cell's row members, and a row member by its column
        ' members.
        Select Case MyCellMember.TableAxisIndex
            Case TableAxisIndexEnum.tiColumnIndex
                If Not mvarCm Is Nothing AndAlso mvarCm.GetType Is GetType(QueryTableParserMembers) Then
                    Dim mvarQueryTableCellMembers As QueryTableParserMembers = mvarCm
                    If mvarQueryTableCellMembers.Count > 0 Then
                        For Each mvarQTCM As QueryTableParserMember In mvarQueryTableCellMembers
                            If mvarQTCM.TableAxisIndex = TableAxisIndexEnum.tiRowIndex Then
                                If mvarMemberSQLString <> "" Then mvarMemberSQLString &= ","
                                mvarMemberSQLString &= mvarQTCM.UniqueName
                            End If
                        Next
                    End If
                End If
            Case TableAxisIndexEnum.tiRowIndex
                If Not mvarCm Is Nothing AndAlso mvarCm.GetType Is GetType(QueryTableParserMembers) Then
                    Dim mvarQueryTableCellMembers As QueryTableParserMembers = mvarCm
                    If mvarQueryTableCellMembers.Count > 0 Then
                        For Each mvarQTCM As QueryTableParserMember In mvarQueryTableCellMembers
                            If mvarQTCM.TableAxisIndex = TableAxisIndexEnum.tiColumnIndex Then
                                If mvarMemberSQLString <> "" Then mvarMemberSQLString &= ","
                                mvarMemberSQLString &= mvarQTCM.UniqueName
                            End If
                        Next
                    End If
                End If
        End Select
        If mvarMemberSQLString <> "" Then mvarMemberSQLString &= ","
        ' CellMeasure is appended as is. If it is empty, the tuple ends with a trailing comma
        ' whenever members were added.
        mvarMemberSQLString &= MyMember.CellMeasure

        ' BottomCount keeps the count lowest-valued descendants by the tuple, the mirror of the
        ' TopCount builder.
        ReturnValue &= "BottomCount|"
        ReturnValue &= "(|"
        ReturnValue &= "Descendants (" & MyCellMember.UniqueName & "," & MyLevel & ",SELF )|"
        ReturnValue &= ",|"
        ReturnValue &= MyCount.ToString & "|"
        ReturnValue &= ",|"
        ReturnValue &= "(" & mvarMemberSQLString & ")|"
        ReturnValue &= ")|"
        ReturnValue &= "}|"
        ReturnValue &= ")|"


        Return ReturnValue

    End Function

    ''' <summary>
    ''' ADOMD-member overload of the BottomCount builder. It matches GetDescendantMemberBestString
    ''' step for step, including the empty return when the mouse cell has no measure, and differs
    ''' only in using BottomCount.
    ''' </summary>
    Private Function GetDescendantMemberWorstString(ByRef MyAxis As QueryAxisObject, ByVal MyCellMember As Microsoft.AnalysisServices.AdomdClient.Member, _
                                                    ByVal MyLevel As String, MyCount As Integer) As String

        Dim ReturnValue As String = ""

        Dim mvarMemberSQLString As String
        Dim mvarMeasure As QueryMeasure = Nothing

        Try
            mvarMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, mvarMouseRow, mvarMouseCol)
        Catch ex As Exception

        End Try


        If mvarMeasure Is Nothing Then
            Return ""
        End If

        ReturnValue &= "Hierarchize|"
        ReturnValue &= "(|"
        ReturnValue &= "{|"
        ReturnValue &= "Filter|"
        ReturnValue &= "(|"
        ReturnValue &= "Extract|"
        ReturnValue &= "(|"
        ReturnValue &= MyAxis.NoDimensionPropertiesString & "|"
        ReturnValue &= ",|"
        ReturnValue &= QueryTableResult.SelectedCube.GetParentHeirarchyUniqueName(MyCellMember) & "|"
        ReturnValue &= ")|"
        ReturnValue &= ",|"
        ReturnValue &= "NOT " & QueryTableResult.SelectedCube.GetParentHeirarchyUniqueName(MyCellMember) & _
                      ".CurrentMember IS  " & MyCellMember.UniqueName & "|"
        ReturnValue &= ")|"
        ReturnValue &= ",|"

        mvarMemberSQLString = ""
        ' The axis of the clicked member chooses whether drill-down elements come from the mouse
        ' column or the mouse row. The resulting tuple has the same form as in the TopCount
        ' builder.
        Select Case GetTableAxisIndex(MyCellMember)
            Case TableAxisIndexEnum.tiColumnIndex
                Dim mvarMembers As QueryAdomdCellMembers = QueryTableResult.GetFastDrillDownColumnElements(GridQueryControl, mvarMouseCol)
                If Not mvarMembers Is Nothing AndAlso mvarMembers.Count > 0 Then
                    For Each mvarMember As Microsoft.AnalysisServices.AdomdClient.Member In mvarMembers
                        If mvarMemberSQLString <> "" Then mvarMemberSQLString &= ","
                        mvarMemberSQLString &= mvarMember.UniqueName
                    Next
                End If
            Case TableAxisIndexEnum.tiRowIndex
                Dim mvarMembers As QueryAdomdCellMembers = QueryTableResult.GetFastDrillDownRowElements(GridQueryControl, mvarMouseRow)
                If Not mvarMembers Is Nothing AndAlso mvarMembers.Count > 0 Then
                    For Each mvarMember As Microsoft.AnalysisServices.AdomdClient.Member In mvarMembers
                        If mvarMemberSQLString <> "" Then mvarMemberSQLString &= ","
                        mvarMemberSQLString &= mvarMember.UniqueName
                    Next
                End If
        End Select
        If mvarMemberSQLString <> "" Then mvarMemberSQLString &= ","
        mvarMemberSQLString &= mvarMeasure.MeasureName

        ReturnValue &= "BottomCount|"
        ReturnValue &= "(|"
        ReturnValue &= "Descendants (" & MyCellMember.UniqueName & "," & MyLevel & ",SELF )|"
        ReturnValue &= ",|"
        ReturnValue &= MyCount.ToString & "|"
        ReturnValue &= ",|"
        ReturnValue &= "(" & mvarMemberSQLString & ")|"
        ReturnValue &= ")|"
        ReturnValue &= "}|"
        ReturnValue &= ")|"


        Return ReturnValue

    End Function


    ''' <summary>
    ''' Rebuilds the current query with the row axis (axis 1) rewritten by the parser function and
    ''' runs it as an internal query. Axis 0 and its dimension properties are reused unchanged.
    ''' </summary>
    Public Overrides Sub OnExecuteRowFunction(ByRef MyParserFunction As ParserFunction)

        Dim mvarNewMDX As String = ""
        Dim mvarRowAxisString As String = ""

        Dim mvarColumnAxisString As String = ""

        Dim mvarRowDimensionPropertiesString As String = ""

        Dim mvarColumnDimensionPropertiesString As String = ""


        ' Any missing prerequisite, including an empty cell set, ends the call silently with no
        ' query run.
        If MyParserFunction Is Nothing Then Exit Sub

        If QueryTableResult Is Nothing Then Exit Sub
        If QueryTableResult.SelectedCube Is Nothing Then Exit Sub

        If QueryTableResult.CellSet Is Nothing Then Exit Sub

        ' Axis objects are indexed by MDX axis number: index 0 feeds the columns and index 1 feeds
        ' the rows. With a single axis, the row string stays empty.
        If QueryTableResult.QueryAxisObjects.Count > 0 Then
            mvarColumnAxisString = QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
            mvarColumnDimensionPropertiesString &= QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(False)
        End If

        If QueryTableResult.QueryAxisObjects.Count > 1 Then
            mvarRowAxisString = QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
            mvarRowDimensionPropertiesString &= QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(False)
        End If


        ' The call continues when only one axis has text, so the row function can run even with an
        ' empty row string.
        If mvarRowAxisString = "" AndAlso mvarColumnAxisString = "" Then Exit Sub

        Dim mvarQueryTableResult As QueryTableResult

        ' When table operations are active and a base query was stored, the function is applied to
        ' that stored query instead of the displayed one. A fresh QueryTableResult is parsed from
        ' it and inherits the current display mode and operation list.
        If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
            Dim mvarBaseStringFromTableOperations As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

            mvarQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, mvarBaseStringFromTableOperations, _
                                                       QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
            mvarQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
            mvarQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

            Try
                For Each mvarQueryMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                    ' Measures whose caption contains SUMA_STRING or AVG_STRING are not carried
                    ' over, so generated sum and average measures are not duplicated when the
                    ' operations are reapplied. If the loop throws, the measures added so far are
                    ' kept and the rest are skipped.
                    If Not (mvarQueryMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse mvarQueryMeasure.MeasureCaption.Contains(AVG_STRING)) Then
                        mvarQueryTableResult.QueryMeasures.Add(mvarQueryMeasure)
                    End If
                Next

            Catch ex As Exception

            End Try

        Else
            ' Without table operations or a stored base, the displayed result is used directly.
            mvarQueryTableResult = QueryTableResult
        End If

        ' The parser function turns the current row set into its new MDX. The column set is left
        ' untouched.
        mvarRowAxisString = MyParserFunction.GetFunctionMdx(mvarRowAxisString)


        ' ExtractWithExpression must run before WithExpression is read, because it fills in any
        ' calculated members the function needs for this cube.
        MyParserFunction.ExtractWithExpression(mvarQueryTableResult.SelectedCube)
        Dim mvarFunctionElementCalculations As String = MyParserFunction.WithExpression
        If mvarQueryTableResult.WithClause <> "" Then
            mvarNewMDX &= "WITH|" & mvarQueryTableResult.WithClause & "|"

            If mvarFunctionElementCalculations <> "" Then
                mvarNewMDX &= mvarFunctionElementCalculations & "|"

                ' When both the existing WITH clause and the function's calculations are present,
                ' the combined text goes through OptimizeMdxCommand and then GetWithMdx. When only
                ' one is present, it is appended as is.
                mvarNewMDX = GetWithMdx(OptimizeMdxCommand(mvarNewMDX))
            End If
        Else
            If mvarFunctionElementCalculations <> "" Then
                mvarNewMDX &= "WITH|" & mvarFunctionElementCalculations & "|"
            End If
        End If

        ' NON EMPTY is kept per axis exactly as the source result defined it.
        mvarNewMDX &= "SELECT|"
        If mvarQueryTableResult.IsNonEmptyDefinedOnColumn Then mvarNewMDX &= "NON EMPTY|"
        mvarNewMDX &= mvarColumnAxisString & "|"
        If mvarColumnDimensionPropertiesString <> "" Then
            mvarNewMDX &= "DIMENSION PROPERTIES|" & mvarColumnDimensionPropertiesString & "|"
        End If

        mvarNewMDX &= "ON AXIS(0)|"

        mvarNewMDX &= ",|"

        If mvarQueryTableResult.IsNonEmptyDefinedOnRow Then mvarNewMDX &= "NON EMPTY|"
        mvarNewMDX &= mvarRowAxisString & "|"
        If mvarRowDimensionPropertiesString <> "" Then
            mvarNewMDX &= "DIMENSION PROPERTIES|" & mvarRowDimensionPropertiesString & "|"
        End If
        mvarNewMDX &= "ON AXIS(1)|"


        mvarNewMDX &= "FROM|"
        mvarNewMDX &= mvarQueryTableResult.CubeName & "|"


        ' The WHERE clause is appended without a trailing | marker, since it is the last part
        ' before OptimizeMdxCommand.
        If mvarQueryTableResult.WhereClause <> "" Then
            mvarNewMDX &= "WHERE|" & mvarQueryTableResult.WhereClause
        End If


        mvarNewMDX = OptimizeMdxCommand(mvarNewMDX)

        ' CELL PROPERTIES is added after OptimizeMdxCommand, joined with real line breaks instead
        ' of | markers, so it ends the final statement.
        If mvarQueryTableResult.CellPropertiesClause <> "" Then
            mvarNewMDX &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & mvarQueryTableResult.CellPropertiesClause
        End If


        If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
        ' A new history entry is created for each run. Its names, Function plus rows, label the
        ' internal query in the query history.
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.idtRowFunction)

        mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.Z00007_Function
        mvarQueryInternalBase.ItemUniqueName = "Function"
        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z00007_Function & "-" & My.Resources.CubePlayerLocalization.ELEMENT_ROWS

        ' With TestingMod_SumAndAverage on and table operations present, the generated MDX is
        ' stored in the style and the field before the sum and average rows and columns are added.
        ' The next function call therefore rebuilds from this version without them.
        If TestingMod_SumAndAverage Then
            If mvarQueryTableResult.TableOperationsList.Count > 0 Then
                IQueryTableStyle.SetValue("TableOperationsBaseMDX", mvarNewMDX)
                TableOperationsBaseMDX = mvarNewMDX
                mvarNewMDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, mvarQueryTableResult, mvarNewMDX)
            End If
        End If

        ' Runs the finished MDX through the class's internal query path.
        ExecuteInternalQuery(mvarNewMDX, False)

    End Sub

    ''' <summary>
    ''' Column counterpart of OnExecuteRowFunction: the parser function rewrites axis 0, and axis 1
    ''' is reused unchanged.
    ''' </summary>
    Public Overrides Sub OnExecuteColumnFunction(ByRef MyParserFunction As ParserFunction)


        Dim mvarNewMDX As String = ""
        Dim mvarRowAxisString As String = ""
        Dim mvarColumnAxisString As String = ""

        Dim mvarRowDimensionPropertiesString As String = ""

        Dim mvarColumnDimensionPropertiesString As String = ""


        If MyParserFunction Is Nothing Then Exit Sub

        If QueryTableResult Is Nothing Then Exit Sub

        If QueryTableResult.SelectedCube Is Nothing Then Exit Sub

        If QueryTableResult.CellSet Is Nothing Then Exit Sub

        If QueryTableResult.QueryAxisObjects.Count > 0 Then
            mvarColumnAxisString = QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
            mvarColumnDimensionPropertiesString &= QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(False)
        End If

        If QueryTableResult.QueryAxisObjects.Count > 1 Then
            mvarRowAxisString = QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
            mvarRowDimensionPropertiesString &= QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(False)
        End If

        ' Only the column string is required, because this function rewrites it. An empty row axis
        ' is allowed and is simply left out of the query.
        If mvarColumnAxisString = "" Then Exit Sub


        Dim mvarQueryTableResult As QueryTableResult

        ' Uses the same stored-base rule as the row function. The new result is parsed from the
        ' stored MDX and loses only the sum and average measures.
        If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
            Dim mvarBaseStringFromTableOperations As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
            mvarQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, mvarBaseStringFromTableOperations, _
                                                       QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)

            mvarQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
            mvarQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

            Try
                For Each mvarQueryMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                    If Not (mvarQueryMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse mvarQueryMeasure.MeasureCaption.Contains(AVG_STRING)) Then
                        mvarQueryTableResult.QueryMeasures.Add(mvarQueryMeasure)
                    End If
                Next

            Catch ex As Exception

            End Try

        Else
            mvarQueryTableResult = QueryTableResult
        End If

        ' Only the column set is passed through the parser function here.
        mvarColumnAxisString = MyParserFunction.GetFunctionMdx(mvarColumnAxisString)


        MyParserFunction.ExtractWithExpression(mvarQueryTableResult.SelectedCube)
        Dim mvarFunctionElementCalculations As String = MyParserFunction.WithExpression
        ' WITH handling matches the row function: both parts present means optimise and then
        ' rebuild with GetWithMdx, and otherwise whichever part exists is appended.
        If mvarQueryTableResult.WithClause <> "" Then
            mvarNewMDX &= "WITH|" & mvarQueryTableResult.WithClause & "|"

            If mvarFunctionElementCalculations <> "" Then
                mvarNewMDX &= mvarFunctionElementCalculations & "|"

                mvarNewMDX = GetWithMdx(OptimizeMdxCommand(mvarNewMDX))
            End If
        Else
            If mvarFunctionElementCalculations <> "" Then
                mvarNewMDX &= "WITH|" & mvarFunctionElementCalculations & "|"
            End If
        End If

        mvarNewMDX &= "SELECT|"
        If mvarQueryTableResult.IsNonEmptyDefinedOnColumn Then mvarNewMDX &= "NON EMPTY|"
        mvarNewMDX &= mvarColumnAxisString & "|"
        If mvarColumnDimensionPropertiesString <> "" Then mvarNewMDX &= "DIMENSION PROPERTIES|" & mvarColumnDimensionPropertiesString & "|"
        mvarNewMDX &= "ON AXIS(0)|"

        ' The row axis is emitted only when the source query had one, so a columns-only query
        ' stays columns-only.
        If mvarRowAxisString <> "" Then
            mvarNewMDX &= ",|"

            If mvarQueryTableResult.IsNonEmptyDefinedOnRow Then mvarNewMDX &= "NON EMPTY|"
            mvarNewMDX &= mvarRowAxisString & "|"

            If mvarRowDimensionPropertiesString <> "" Then
                mvarNewMDX &= "DIMENSION PROPERTIES|" & mvarRowDimensionPropertiesString & "|"
            End If
            mvarNewMDX &= "ON AXIS(1)|"
        End If

        mvarNewMDX &= "FROM|"
        mvarNewMDX &= mvarQueryTableResult.CubeName & "|"


        If mvarQueryTableResult.WhereClause <> "" Then
            mvarNewMDX &= "WHERE|" & mvarQueryTableResult.WhereClause
        End If

        ' As in the row function, CELL PROPERTIES is appended only after OptimizeMdxCommand has
        ' processed the | separated text.
        mvarNewMDX = OptimizeMdxCommand(mvarNewMDX)

        If mvarQueryTableResult.CellPropertiesClause <> "" Then
            mvarNewMDX &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & mvarQueryTableResult.CellPropertiesClause
        End If

        If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
        ' The history entry uses the same drill type as the row function. Only the friendly name,
        ' which ends in the localized columns label, tells the two apart.
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.idtRowFunction)

        mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.Z00007_Function
        mvarQueryInternalBase.ItemUniqueName = "Function"
        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z00007_Function & "-" & My.Resources.CubePlayerLocalization.ELEMENT_COLUMNS

        ' Stores the pre-calculation MDX as the new table-operations base before adding sum and
        ' average rows and columns, the same order the row function uses.
        If TestingMod_SumAndAverage Then
            If mvarQueryTableResult.TableOperationsList.Count > 0 Then
                IQueryTableStyle.SetValue("TableOperationsBaseMDX", mvarNewMDX)
                TableOperationsBaseMDX = mvarNewMDX
                mvarNewMDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, mvarQueryTableResult, mvarNewMDX)
            End If
        End If

        ' The query runs whether or not the sum and average extension was applied.
        ExecuteInternalQuery(mvarNewMDX, False)

    End Sub

End Class
End Namespace
