' Applies a parsed MDX function to the members a hierarchy currently has on the row or column axis
' of the results table, and runs the rewritten query. Both methods follow the same path: they
' choose a query context, join that hierarchy's members on the axis into a delimited set, and let
' the parser function wrap the set and supply its WITH text. The context then splices everything
' into a full query, which goes to ExecuteInternalQuery under a new internal history entry. The
' methods share the table-operations state. When operations exist and a base MDX is stored in the
' table style, that stored MDX is the starting query, and in testing mode the newly built query is
' stored back as the next base before extra row and column calculations are added.
Option Strict On
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsTableSource
    Inherits CubePlayerTableSource

    ''' <summary>
    ''' Rewrites the rows axis: the hierarchy's row members become the function's argument, and the
    ''' query built around them replaces the current internal query. It returns without effect when
    ''' the function, the current result, its cube or its cell set is missing, or when the hierarchy
    ''' has no row members.
    ''' </summary>
    Public Overrides Sub OnExecuteRowFunction(ByRef MyParserFunction As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction, ByRef MyHierarchy As Heirarchy)
        'OJO la búsqueda no debe ser sensible a mayúsculas y minúsculas ! porque me da void
        If MyParserFunction Is Nothing Then Exit Sub
        If QueryTableResult Is Nothing Then Exit Sub
        ' The cube is needed later, both to build the alternative context and to extract the WITH
        ' text, so it is checked before any work starts.
        If QueryTableResult.SelectedCube Is Nothing Then Exit Sub
        If QueryTableResult.CellSet Is Nothing Then Exit Sub

        Dim IntQueryString As String = ""
        Dim ResultQueryString As String = ""
        Dim WithExpressionTextBox As String = ""

        Try

            '=======================================================================================
            ' Se obtiene el Metodo de Extraccion de Rows
            '=======================================================================================
            Dim ResultTableQueryContext As QueryTableResult

            ' The stored base query is used only when both conditions hold. With operations but no
            ' stored MDX, or with stored MDX but no operations, the current result itself is the
            ' context.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                Dim TableOperationsBaseMDXTmp As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                ' Se realiza una Consulta "Sub" con solo las medidas de tipo AVG o SUM
                ResultTableQueryContext = New QueryTableResult(QueryTableResult.SelectedCube, TableOperationsBaseMDXTmp, _
                                                               QueryTableResult.CPRowQueryHierarchies, _
                                                               QueryTableResult.CPColumnQueryHierarchies, False)
                ' The new context takes its display mode and operations list from the current
                ' result, so the later operations count check and
                ' AdditionalRowsAndColumnsCalculation see the same settings.
                ResultTableQueryContext.DisplayMode = QueryTableResult.DisplayMode
                ResultTableQueryContext.TableOperationsList = QueryTableResult.TableOperationsList

                Try
                    ' Only measures whose caption contains neither SUMA_STRING nor AVG_STRING are
                    ' carried over, so sum and average measures are left out of the new context.
                    ' If copying throws, the empty Catch ends the loop silently, the measures
                    ' already added stay, and the method goes on.
                    For Each itQueryMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                        If Not (itQueryMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse _
                           itQueryMeasure.MeasureCaption.Contains(AVG_STRING)) Then
                            ResultTableQueryContext.QueryMeasures.Add(itQueryMeasure)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
                ResultTableQueryContext = QueryTableResult
            End If

            ' Members are looked up by the hierarchy's unique name. Having no members means there
            ' is nothing to pass to the function, so the method quits before the internal query is
            ' touched.
            Dim RowHierarchies As GarroTix.Strings.CPStrings = ResultTableQueryContext.GetRowDimensionMembers(MyHierarchy.UniqueName)
            If RowHierarchies Is Nothing Then Exit Sub
            If RowHierarchies.Count <= 0 Then Exit Sub

            ' Members are joined with ",|" and wrapped in "{|" and "}|". For example, members M1
            ' and M2 give "M1,|M2" and then "{|M1,|M2}|". A separator is added only once the
            ' string is non-empty, so leading empty member strings produce no separator.
            For IndexCounter As Integer = 0 To RowHierarchies.Count - 1
                If IntQueryString <> "" Then
                    IntQueryString &= ",|"
                End If
                IntQueryString &= RowHierarchies(IndexCounter)
            Next
            '=======================================================================================
            ' Se finaliza la generacion de nombre de la dimension
            '=======================================================================================
            If IntQueryString <> "" Then
                IntQueryString = "{|" & IntQueryString & "}|"
            End If
            '=======================================================================================
            ' Se obtiene el MDX de la funcion
            '=======================================================================================
            IntQueryString = MyParserFunction.GetFunctionMdx(IntQueryString)
            '=======================================================================================
            ' Se obtiene el WITH 
            '=======================================================================================
            MyParserFunction.ExtractWithExpression(ResultTableQueryContext.SelectedCube)
            ' Read after ExtractWithExpression has run against the context's cube, which in both
            ' branches is the current result's SelectedCube.
            WithExpressionTextBox = MyParserFunction.WithExpression

            '=======================================================================================
            ' Se establece el MDX a ejecutar
            '=======================================================================================
            Dim RowDimensions As New GarroTix.Strings.CPStrings
            ' The context's existing row dimensions are passed to GetInsertDimensionMdx together
            ' with the hierarchy, the function set and the WITH text, and it returns the complete
            ' rows-axis query. An empty result skips the history entry and execution entirely.
            ResultTableQueryContext.ExtractRowDimensions(RowDimensions, True)

            ResultQueryString = ResultTableQueryContext.GetInsertDimensionMdx(MyHierarchy, RowDimensions, _
                                                                       IntQueryString, WithExpressionTextBox, _
                                                                       TableAxisIndexEnum.RowsAxis, True, True)

            '=======================================================================================
            ' Se ejecuta el MDX de la Función
            '=======================================================================================
            If ResultQueryString <> "" Then
                '=======================================================================================
                ' Se borra la herramienta del Query actual
                '=======================================================================================
                If mvarQueryInternalBase IsNot Nothing Then
                    mvarQueryInternalBase = Nothing
                End If
                '=======================================================================================
                ' Se crea el internal query
                '=======================================================================================
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.ExecuteFunction)
                ' The new entry is parented like mvarQueryHistories and tagged ExecuteFunction.
                ' Its friendly name is the localized function label, a dash, the rows label and
                ' the hierarchy name in parentheses, such as "(Year)" for a hierarchy named Year.
                mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.Z00007_Function
                mvarQueryInternalBase.ItemUniqueName = "Function"
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z00007_Function & "-" & My.Resources.CubePlayerLocalization.ELEMENT_ROWS & _
                                                     "(" & MyHierarchy.Name & ")"
                ' In testing mode with table operations, the plain query is saved in both the
                ' table style and the TableOperationsBaseMDX field before it is extended. The next
                ' function call on either axis therefore starts from this query, while only the
                ' extended query returned by AdditionalRowsAndColumnsCalculation is executed.
                If TestingMod_SumAndAverage Then
                    If ResultTableQueryContext.TableOperationsList.Count > 0 Then
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", ResultQueryString)
                        TableOperationsBaseMDX = ResultQueryString
                        ResultQueryString = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, ResultTableQueryContext, ResultQueryString)
                    End If
                End If

                ' Runs only when a non-empty query was produced. Any exception in the block above
                ' ends the method and shows its message.
                ExecuteInternalQuery(ResultQueryString, False)
            End If
        Catch ex As Exception
            ' By the time an exception reaches this point, mvarQueryInternalBase may already hold
            ' the new entry, for example when ExecuteInternalQuery itself fails.
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Column counterpart of OnExecuteRowFunction, with the same guards, context choice, measure
    ''' filter and history handling. It differs in reading column members and dimensions, targeting
    ''' ColumnsAxis, labelling the entry with the columns label and appending the context's CELL
    ''' PROPERTIES clause, which the row version does not do.
    ''' </summary>
    Public Overrides Sub OnExecuteColumnFunction(ByRef MyParserFunction As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction, ByRef MyHierarchy As Heirarchy)
        'OJO la búsqueda no debe ser sensible a mayúsculas y minúsculas ! porque me da void
        If MyParserFunction Is Nothing Then Exit Sub
        If QueryTableResult Is Nothing Then Exit Sub
        If QueryTableResult.SelectedCube Is Nothing Then Exit Sub
        If QueryTableResult.CellSet Is Nothing Then Exit Sub

        Dim IntQueryString As String = ""
        Dim ResultQueryString As String = ""
        Dim WithExpressionTextBox As String = ""

        Try

            '=======================================================================================
            ' Se obtiene el Metodo de Extraccion de Columns
            '=======================================================================================
            Dim ColumnHierarchies As GarroTix.Strings.CPStrings

            '=======================================================================================
            Dim ResultTableQueryContext As QueryTableResult

            ' The same rule as for rows applies: the stored base MDX becomes the context only when
            ' operations exist and the style holds a non-empty value.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                Dim TableOperationsBaseMDXTmp As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                ' Se realiza una Consulta "Sub" con solo las medidas de tipo AVG o SUM
                ResultTableQueryContext = New QueryTableResult(QueryTableResult.SelectedCube, TableOperationsBaseMDXTmp, _
                                                               QueryTableResult.CPRowQueryHierarchies, _
                                                               QueryTableResult.CPColumnQueryHierarchies, False)
                ResultTableQueryContext.DisplayMode = QueryTableResult.DisplayMode
                ResultTableQueryContext.TableOperationsList = QueryTableResult.TableOperationsList

                Try
                    ' Keeps only measures whose caption contains neither marker. A failure partway
                    ' through the loop is swallowed and leaves a partial measure list.
                    For Each itQueryMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                        If Not (itQueryMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse _
                           itQueryMeasure.MeasureCaption.Contains(AVG_STRING)) Then
                            ResultTableQueryContext.QueryMeasures.Add(itQueryMeasure)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
                ResultTableQueryContext = QueryTableResult
            End If

            ' Column members of the hierarchy. None at all ends the method with the internal query
            ' unchanged.
            ColumnHierarchies = ResultTableQueryContext.GetColumnDimensionMembers(MyHierarchy.UniqueName)
            If ColumnHierarchies Is Nothing Then Exit Sub
            If ColumnHierarchies.Count <= 0 Then Exit Sub

            ' Members are joined exactly as on rows: M1 and M2 become "{|M1,|M2}|".
            For IndexCounter As Integer = 0 To ColumnHierarchies.Count - 1
                If IntQueryString <> "" Then
                    IntQueryString &= ",|"
                End If
                IntQueryString &= ColumnHierarchies(IndexCounter)
            Next

            If IntQueryString <> "" Then
                IntQueryString = "{|" & IntQueryString & "}|"
            End If
            '=======================================================================================
            ' Se obtiene el MDX de la funcion
            '=======================================================================================
            IntQueryString = MyParserFunction.GetFunctionMdx(IntQueryString)
            '=======================================================================================
            ' Se obtiene el WITH 
            '=======================================================================================
            MyParserFunction.ExtractWithExpression(ResultTableQueryContext.SelectedCube)
            WithExpressionTextBox = MyParserFunction.WithExpression

            '=======================================================================================
            ' Se establece el MDX a ejecutar
            '=======================================================================================
            Dim ColumnDimensions As New GarroTix.Strings.CPStrings
            ' Existing column dimensions tell GetInsertDimensionMdx what already sits on the
            ' columns axis, where the function set is inserted for this hierarchy.
            ResultTableQueryContext.ExtractColumnDimensions(ColumnDimensions, True)

            ResultQueryString = ResultTableQueryContext.GetInsertDimensionMdx(MyHierarchy, ColumnDimensions, _
                                                                       IntQueryString, WithExpressionTextBox, _
                                                                       TableAxisIndexEnum.ColumnsAxis, True, True)

            '=======================================================================================
            ' Se ejecuta el MDX de la Función
            '=======================================================================================
            If ResultQueryString <> "" Then
                'Se revisa si se debe adicionar los CELLPROPERTIES
                If ResultTableQueryContext.CellPropertiesClause <> "" Then
                    ' Appended after two line breaks and a CELL PROPERTIES header, before the
                    ' testing-mode step, so in testing mode the stored base MDX also carries this
                    ' clause.
                    ResultQueryString &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & ResultTableQueryContext.CellPropertiesClause
                End If
                '=======================================================================================
                ' Se borra la herramienta del Query actual
                '=======================================================================================
                If mvarQueryInternalBase IsNot Nothing Then
                    mvarQueryInternalBase = Nothing
                End If
                '=======================================================================================
                ' Se crea el internal query
                '=======================================================================================
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.ExecuteFunction)
                mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.Z00007_Function
                mvarQueryInternalBase.ItemUniqueName = "Function"
                ' The friendly name uses the columns label, so history entries show which axis the
                ' function was applied to.
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z00007_Function & "-" & My.Resources.CubePlayerLocalization.ELEMENT_COLUMNS & _
                                                     "(" & MyHierarchy.Name & ")"

                If TestingMod_SumAndAverage Then
                    ' As on rows, the unextended query becomes the stored base, and only the
                    ' version returned by AdditionalRowsAndColumnsCalculation is executed.
                    If ResultTableQueryContext.TableOperationsList.Count > 0 Then
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", ResultQueryString)
                        TableOperationsBaseMDX = ResultQueryString
                        ResultQueryString = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, ResultTableQueryContext, ResultQueryString)
                    End If
                End If

                ' Runs only for a non-empty query. Failures in the main block end the method and
                ' show their message.
                ExecuteInternalQuery(ResultQueryString, False)
            End If
        Catch ex As Exception
            ' Exceptions from building or running the column query end here, possibly after
            ' mvarQueryInternalBase has already been replaced.
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub

End Class
End Namespace
