' Adds, for each measure of the current query, a calculated member that shows each cell's share of
' the measure's total over the displayed set, and then runs the rewritten query. It starts from
' the menu item that raised the event: the item's tag must be a measure-level member, either a
' QueryTableParserMember or an ADOMD Member. It then picks a base query: the saved pre-operations
' MDX when table operations exist, otherwise the result on screen. From that base it declares
' named sets for the rows, the columns and a total set, builds one percentage member per measure,
' and rebuilds the axis that holds the measures. It assembles all of this as pipe-separated MDX,
' records a new QueryHistory in the mvarQueryInternalBase field, and optionally passes the text
' through the sum-and-average step before executing it. That step saves the base MDX under the
' "TableOperationsBaseMDX" style key, and a later call reads the key back at the base-query
' choice.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Strings


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsTableSource
    Inherits CubePlayerTableSource

#Region "Events"
    ''' <summary>
    ''' The event handler receives the clicked menu item as sender. Every early return before
    ''' ExecuteInternalQuery leaves the displayed result and the history entry untouched.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnPercentInSet(ByVal sender As Object, ByVal e As EventArgs)
        ' The tag branches below fill these five values: unique name, caption, owning hierarchy
        ' and table axis. The checks after the base query is chosen reject any that keep their
        ' empty default.
        Dim mvarMemberUniqueName As String = "" ' MedidaE
        Dim mvarMemberCaption As String = "" ' MISC
        Dim mvarWithClause As String = ""
        Dim mvarTableAxisIndex As TableAxisIndexEnum = TableAxisIndexEnum.None ' FILA/COLUMNA
        Dim mvarHeirarchy As Heirarchy = Nothing ' Dimension

        ' Any exception ends the action and is reported. Every Exit Sub below leaves without
        ' any feedback to the user.
        Try

            ' Se recupera la informacion del item clickeado en el menu
            ' ------------------------------------------------------------------------
            If sender Is Nothing Then Exit Sub
            ' The comparison is on the exact runtime type, so a class derived from
            ' ToolStripMenuItem is rejected here just like any other sender.
            If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
            Dim OptionalMenuItem As ToolStripMenuItem
            OptionalMenuItem = CType(sender, ToolStripMenuItem)
            If OptionalMenuItem Is Nothing Then Exit Sub
            ' The tag carries the member the menu was opened on, and without it there is nothing
            ' to compute a percentage for.
            If OptionalMenuItem.Tag Is Nothing Then Exit Sub

            ' son miembros del tag
            ' -----------------------------------------------------
            Select Case OptionalMenuItem.Tag.GetType
                ' Select Case on a Type compares Type objects for equality, so only these two
                ' exact tag types are handled. A tag of any other type leaves the locals at their
                ' defaults, and the checks after the base query is chosen then end the handler.
                Case GetType(QueryTableParserMember)
                    Dim qtpm As QueryTableParserMember
                    qtpm = CType(OptionalMenuItem.Tag, QueryTableParserMember)
                    If qtpm Is Nothing Then Exit Sub
                    If qtpm.Level Is Nothing Then Exit Sub
                    ' Only a member of a measures level can start this calculation; a member of an
                    ' ordinary dimension level ends the handler without feedback.
                    If qtpm.Level.IsMeasureLevel = False Then Exit Sub

                    ' The unique name later becomes the history entry's ItemUniqueName and the
                    ' source of its ShortName. The caption only has to be non-empty, because the
                    ' loop over measures overwrites it.
                    mvarMemberUniqueName = qtpm.UniqueName
                    mvarMemberCaption = qtpm.Caption
                    mvarHeirarchy = qtpm.Level.Heirarchy
                    ' The axis of the clicked member decides which axis gets rebuilt with the
                    ' percentage members and which one is repeated unchanged.
                    mvarTableAxisIndex = qtpm.TableAxisIndex

                ' son miembros de las filas 0 columnas
                Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    ' A Member from the ADOMD client library has no level object of its own here,
                    ' so its level is resolved through the selected cube by level name.
                    Dim m As Microsoft.AnalysisServices.AdomdClient.Member
                    m = CType(OptionalMenuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    If m Is Nothing Then Exit Sub

                    ' se debe retornar el level de la salerrell
                    ' --------------------------------------------
                    Dim DimensionLevel As Level = Nothing
                    ' LevelFromUniqueName returns Nothing when the cube has no level by that name,
                    ' which ends the handler on the next line.
                    DimensionLevel = Me.QueryTableResult.SelectedCube.LevelFromUniqueName(m.LevelName)
                    If DimensionLevel Is Nothing Then Exit Sub
                    If DimensionLevel.IsMeasureLevel = False Then Exit Sub

                    mvarMemberUniqueName = m.UniqueName
                    mvarMemberCaption = m.Caption
                    mvarHeirarchy = DimensionLevel.Heirarchy
                    ' GetTableAxisIndex maps the ADOMD member to this table's row or column axis;
                    ' a result of None stops the handler at the axis check further down.
                    mvarTableAxisIndex = Me.GetTableAxisIndex(m)
            End Select

            ' se crea un nuevo query, sobre el query actual, para que el 
            ' contentedor contenga los datos que desean verse. Es decir
            ' si hay un sumar y promediar
            ' ----------------------------------------------------------
            Dim mvarBaseQueryTableResult As QueryTableResult
            ' When table operations such as added sum or average rows exist and a base MDX was
            ' saved by an earlier run of the sum-and-average step, the calculation starts from
            ' that saved query instead of the one on screen. The set and axis texts are therefore
            ' taken from the query before AdditionalRowsAndColumnsCalculation changed it.
            If Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso _
               String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) = False Then

                Dim error_esto As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                ' The new result reuses the selected cube and the row and column query hierarchies
                ' of the displayed result, and only its MDX comes from the saved style value.
                mvarBaseQueryTableResult = New QueryTableResult(Me.QueryTableResult.SelectedCube, _
                                                                error_esto, _
                                                                Me.QueryTableResult.CPRowQueryHierarchies, _
                                                                Me.QueryTableResult.CPColumnQueryHierarchies, _
                                                                False)

                ' DisplayMode and the operations list are carried over, so the sum-and-average
                ' step near the end still sees a non-empty TableOperationsList for this base.
                mvarBaseQueryTableResult.DisplayMode = Me.QueryTableResult.DisplayMode
                mvarBaseQueryTableResult.TableOperationsList = Me.QueryTableResult.TableOperationsList

                ' An exception while copying measures is ignored, so the base keeps only the
                ' measures that were added before the failure, and processing continues with that
                ' shorter list.
                Try
                    ' Measures whose caption contains SUMA_STRING or AVG_STRING are skipped and
                    ' every other measure is copied in order. For example, with measures "Sales"
                    ' and a "Sales" caption that carries SUMA_STRING, only "Sales" is added.
                    For Each mvarMD As QueryMeasure In Me.QueryTableResult.QueryMeasures
                        If mvarMD.MeasureCaption.Contains(SUMA_STRING) OrElse _
                           mvarMD.MeasureCaption.Contains(AVG_STRING) Then
                        Else
                            mvarBaseQueryTableResult.QueryMeasures.Add(mvarMD)
                        End If
                    Next
                Catch ex As Exception
                End Try

            Else
                ' Without table operations or a saved base MDX, the displayed result itself is
                ' used, and everything below reads its axes, measures and clauses directly.
                mvarBaseQueryTableResult = Me.QueryTableResult
            End If

            ' salir sin un item valido 
            ' -------------------------------------------------------
            If mvarHeirarchy Is Nothing Then Exit Sub
            ' These checks run only after the base query is chosen, so a tag of an unhandled type
            ' or a member with an empty name or caption still ends here, before any MDX is built.
            If mvarMemberUniqueName = "" Then Exit Sub
            If mvarMemberCaption = "" Then Exit Sub

            ' se especfica que el porcentaje es solo de la fila actual
            ' ----------------------------------------------------------
            If mvarTableAxisIndex = TableAxisIndexEnum.None Then Exit Sub

            ' obtiene las medidas y dimensiones en cada uno de los ejes y crea el mdx
            ' -----------------------------------------------------------------------
            Dim mvarColumnDimensionProperties As String = ""
            ' Axis 0 of the base query supplies the column texts and axis 1 the row texts. Each
            ' axis is split into its set text without DIMENSION PROPERTIES and the properties
            ' list, which is re-attached to the rebuilt axis clauses.
            Dim mvarRowDimensionProperties As String = ""
            Dim mvarColumnQueryHierarchies As String = ""
            Dim mvarRowQueryHierarchies As String = ""
            ' A base query with no axis objects leaves both hierarchy strings empty, and the
            ' column check below then ends the handler.
            If mvarBaseQueryTableResult.QueryAxisObjects.Count > 0 Then
                mvarColumnQueryHierarchies = mvarBaseQueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                mvarColumnDimensionProperties &= mvarBaseQueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
            End If
            ' The row axis is optional: a one-axis query leaves the row strings empty, and then no
            ' row set, row clause or ON AXIS(1) part is produced.
            If mvarBaseQueryTableResult.QueryAxisObjects.Count > 1 Then
                mvarRowQueryHierarchies = mvarBaseQueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                mvarRowDimensionProperties &= mvarBaseQueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
            End If

            ' A column axis is required, because the final SELECT always places something on
            ' AXIS(0).
            If mvarColumnQueryHierarchies = "" Then Exit Sub
            Dim mvarWithMDX As String = ""

            Dim mvarPropertiesClause As New CPStrings
            ' This holds the tuple used for the current cell, with the placeholder MEASURE_|
            ' standing where the measures hierarchy sits; it is filled in once per measure in the
            ' member loop.
            Dim mvarMemberWithMeasures As String = "" ' la tupla con la medida
            Dim mvarRowSet As String = ""
            Dim mvarRowSetClause As String = ""
            Dim mvarColumnSet As String = ""
            Dim mvarColumnSetClause As String = ""

            ' The row set is declared only when the base query has rows. Its name is the one
            ' returned by GetSetUniqueName for "CubePlayerRowSet" against the base query, and an
            ' empty return ends the handler.
            If mvarRowQueryHierarchies <> "" Then
                mvarRowSet &= "CubePlayerRowSet"
                mvarRowSet = Me.GetSetUniqueName(mvarRowSet, mvarBaseQueryTableResult)
                If mvarRowSet = "" Then Exit Sub

                ' The clause is kept as pipe-separated tokens in the order SET, name, AS, quote,
                ' set text, quote. It is added to the WITH part in the assembly step and later
                ' passed to GetWithMdx and OptimizeMdxCommand with the rest.
                mvarRowSetClause &= "SET|"
                mvarRowSetClause &= mvarRowSet & "|"
                mvarRowSetClause &= "AS|"
                mvarRowSetClause &= "'|"
                mvarRowSetClause &= mvarRowQueryHierarchies & "|"
                mvarRowSetClause &= "'|"
            End If

            ' The column set is always declared, because the column text was already required
            ' above; like the row set, it is referenced by its returned name and an empty name
            ' ends the handler.
            mvarColumnSet &= "CubePlayerColumnSet"
            mvarColumnSet = Me.GetSetUniqueName(mvarColumnSet, mvarBaseQueryTableResult)
            If mvarColumnSet = "" Then Exit Sub

            mvarColumnSetClause &= "SET|"
            mvarColumnSetClause &= mvarColumnSet & "|"
            mvarColumnSetClause &= "AS|"
            mvarColumnSetClause &= "'|"
            mvarColumnSetClause &= mvarColumnQueryHierarchies & "|"
            mvarColumnSetClause &= "'|"

            ' The total set is what each percentage member sums over. It is built from the named
            ' set of the opposite axis plus every non-measure hierarchy that shares the clicked
            ' measure's axis.
            Dim mvarTotalSetClause As String = ""
            Dim mvarTotalSet As String = ""
            ' el conjunto total se construye a partir del conjunto total de cada uno
            ' de los hierarchy
            ' ------------------------------------------------------------------------------
            Select Case mvarTableAxisIndex
                ' The clicked measure is on the column axis, so the column hierarchies are split
                ' into the measures hierarchy and the others, and the row set supplies the
                ' opposite side.
                Case TableAxisIndexEnum.Column

                    ' obtiene los hierarchy de las columnas
                    Dim mvarColumnDimensions As New CPStrings
                    ' ExtractColumnDimensions fills the list with the unique names of the
                    ' column-axis hierarchies in axis order. More than one name means the measures
                    ' share the column axis with other hierarchies.
                    mvarBaseQueryTableResult.ExtractColumnDimensions(mvarColumnDimensions, True)
                    If mvarColumnDimensions IsNot Nothing AndAlso mvarColumnDimensions.Count > 1 Then

                        Dim mvarColumnDimensionsA As New CPStrings

                        ' Each non-measure hierarchy contributes its CurrentMember and the
                        ' matching hierarchy contributes the MEASURE_| placeholder, keeping axis
                        ' order. For example, [Time], the measures hierarchy and [Product] give
                        ' "[Time].CurrentMember,MEASURE_|,[Product].CurrentMember", which is then
                        ' wrapped in parentheses.
                        For mvarCounter As Integer = 0 To mvarColumnDimensions.Count - 1
                            If mvarMemberWithMeasures <> "" Then mvarMemberWithMeasures &= ","

                            ' String.Equals here is an ordinal, case-sensitive comparison, so the
                            ' hierarchy unique name must match the extracted name exactly to be
                            ' treated as the measures position.
                            If mvarHeirarchy.UniqueName.Equals(mvarColumnDimensions(mvarCounter)) = False Then
                                mvarMemberWithMeasures &= mvarColumnDimensions(mvarCounter) & ".CurrentMember"
                                ' Only the non-measure hierarchies are collected here, since they
                                ' are the ones crossed into the total set below.
                                mvarColumnDimensionsA.Add(mvarColumnDimensions(mvarCounter))
                            Else ' se busca la medida
                                mvarMemberWithMeasures &= "MEASURE_|"
                            End If
                        Next
                        If mvarMemberWithMeasures <> "" Then
                            mvarMemberWithMeasures = "(" & mvarMemberWithMeasures & ")"
                        End If

                        ' When no other hierarchy was collected, no total set clause is written in
                        ' this branch, and the member text later keeps its placeholders because
                        ' the replacement step needs a non-empty total set name.
                        If mvarColumnDimensionsA.Count > 0 Then
                            mvarTotalSetClause = ""
                            Dim mvarTotalSetClauseInternal As String = ""

                            ' The non-measure hierarchies are combined by nesting CrossJoin two at
                            ' a time, each wrapped in braces around the text GetExtractString
                            ' returns for that hierarchy on axis 0. One hierarchy needs no
                            ' CrossJoin, and two need a single one.
                            Select Case mvarColumnDimensionsA.Count
                                Case 1
                                    mvarTotalSetClauseInternal &= "{|"
                                    mvarTotalSetClauseInternal &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarColumnDimensionsA(0)) & "|"
                                    mvarTotalSetClauseInternal &= "}|"
                                Case 2
                                    mvarTotalSetClauseInternal &= "CrossJoin|"
                                    mvarTotalSetClauseInternal &= "(|"
                                    mvarTotalSetClauseInternal &= "{|"
                                    mvarTotalSetClauseInternal &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarColumnDimensionsA(0)) & "|"
                                    mvarTotalSetClauseInternal &= "}|"
                                    mvarTotalSetClauseInternal &= ",|"
                                    mvarTotalSetClauseInternal &= "{|"
                                    mvarTotalSetClauseInternal &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarColumnDimensionsA(1)) & "|"
                                    mvarTotalSetClauseInternal &= "}|"
                                    mvarTotalSetClauseInternal &= ")|"

                                ' For three or more hierarchies, the first two form the innermost
                                ' CrossJoin and each further hierarchy adds one outer level. With
                                ' A, B and C the tokens read CrossJoin, (, CrossJoin({A},{B}),
                                ' ,{C}, ); with D added, a further CrossJoin wraps that whole text
                                ' with {D}.
                                Case Is > 2
                                    Dim mvarTotalSetClauseP2 As String = ""
                                    mvarTotalSetClauseP2 &= "CrossJoin|"
                                    mvarTotalSetClauseP2 &= "(|"
                                    mvarTotalSetClauseP2 &= "{|"
                                    mvarTotalSetClauseP2 &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarColumnDimensionsA(0)) & "|"
                                    mvarTotalSetClauseP2 &= "}|"
                                    mvarTotalSetClauseP2 &= ",|"
                                    mvarTotalSetClauseP2 &= "{|"
                                    mvarTotalSetClauseP2 &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarColumnDimensionsA(1)) & "|"
                                    mvarTotalSetClauseP2 &= "}|"
                                    mvarTotalSetClauseP2 &= ")|"

                                    ' Within this case the count is at least three, so this value
                                    ' is never negative and the prefix and suffix loops below
                                    ' always run together.
                                    Dim mvarCountProperties As Integer = mvarColumnDimensionsA.Count - 3
                                    If mvarCountProperties >= 0 Then

                                        ' luego de garantizar que lo antes mencionado existe
                                        ' ya es posible hacer esta incrusta

                                        ' pasa entre cada uno de los elementos, para buildear 
                                        ' esta parte del mdx
                                        ' -----------------------------------------------------------------
                                        For mvarCounter As Integer = 2 To (mvarColumnDimensionsA.Count - 1)
                                            ' Every hierarchy from the third onward needs one
                                            ' opening "CrossJoin(" here and one closing part in
                                            ' the second loop, so both loops must cover the same
                                            ' range to keep the parentheses balanced.
                                            mvarTotalSetClauseInternal &= "CrossJoin|"
                                            mvarTotalSetClauseInternal &= "(|"
                                        Next

                                        mvarTotalSetClauseInternal &= mvarTotalSetClauseP2

                                        For mvarCounter As Integer = 2 To (mvarColumnDimensionsA.Count - 1)
                                            mvarTotalSetClauseInternal &= ",|"
                                            mvarTotalSetClauseInternal &= "{|"
                                            mvarTotalSetClauseInternal &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarColumnDimensionsA(mvarCounter)) & "|"
                                            mvarTotalSetClauseInternal &= "}|"
                                            mvarTotalSetClauseInternal &= ")|"
                                        Next
                                    End If
                            End Select

                            ' la especificacion de crear un nuevo set que sume todos
                            ' los elementos del set
                            mvarTotalSet &= "TotalSet"
                            ' The total set name is asked for only after the row and column set
                            ' names, so GetSetUniqueName sees the same base query for all three
                            ' requests.
                            mvarTotalSet = Me.GetSetUniqueName(mvarTotalSet, mvarBaseQueryTableResult)
                            If mvarTotalSet = "" Then Exit Sub
                            ' With a row set, the total set is the CrossJoin of all rows with
                            ' every combination of the other column members, so the sum covers the
                            ' whole displayed grid for that measure. Without rows, it is just the
                            ' column combinations.
                            If mvarRowSet <> "" AndAlso mvarRowSetClause <> "" Then
                                mvarTotalSetClause &= "SET|"
                                mvarTotalSetClause &= mvarTotalSet & "|"
                                mvarTotalSetClause &= "AS|"
                                mvarTotalSetClause &= "'|"
                                mvarTotalSetClause &= "CrossJoin|"
                                mvarTotalSetClause &= "(|"
                                mvarTotalSetClause &= mvarRowSet & "|"
                                mvarTotalSetClause &= ",|"
                                mvarTotalSetClause &= mvarTotalSetClauseInternal & "|"
                                mvarTotalSetClause &= ")|"
                                mvarTotalSetClause &= "'|"
                            Else
                                mvarTotalSetClause &= "SET|"
                                mvarTotalSetClause &= mvarTotalSet & "|"
                                mvarTotalSetClause &= "AS|"
                                mvarTotalSetClause &= "'|"
                                mvarTotalSetClause &= mvarTotalSetClauseInternal & "|"
                                mvarTotalSetClause &= "'|"
                            End If
                        End If

                    Else
                        ' If the measures are the only column hierarchy, the tuple is the measure
                        ' alone and the total set is just the row set. Each cell is then divided
                        ' by the measure's sum over all rows: row values 20, 30 and 50 give 0.2,
                        ' 0.3 and 0.5.
                        mvarMemberWithMeasures = "MEASURE_|"

                        ' la especificacion de crear un nuevo set que sume todos
                        ' los elementos del set
                        mvarTotalSet &= "TotalSet"
                        ' This branch uses its own GetSetUniqueName call because the two-or-more
                        ' branch above never runs when only the measures are on the column axis.
                        mvarTotalSet = Me.GetSetUniqueName(mvarTotalSet, mvarBaseQueryTableResult)
                        If mvarTotalSet = "" Then Exit Sub

                        mvarTotalSetClause &= "SET|"
                        mvarTotalSetClause &= mvarTotalSet & "|"
                        mvarTotalSetClause &= "AS|"
                        mvarTotalSetClause &= "'|"
                        mvarTotalSetClause &= mvarRowSet & "|"
                        mvarTotalSetClause &= "'|"
                    End If

                ' This case mirrors the column case with the axes swapped: row hierarchies come
                ' from axis 1, and the column set takes the place of the row set.
                Case TableAxisIndexEnum.Row

                    ' obtener las columnas del eje fila
                    Dim mvarRowDimensions As New CPStrings
                    ' ExtractRowDimensions fills the list with row-axis hierarchy names in order;
                    ' more than one name means the measures share the row axis with other
                    ' hierarchies.
                    mvarBaseQueryTableResult.ExtractRowDimensions(mvarRowDimensions, True)
                    If mvarRowDimensions IsNot Nothing AndAlso mvarRowDimensions.Count > 1 Then

                        Dim mvarRowDimensionsA As New CPStrings

                        For mvarCounter As Integer = 0 To mvarRowDimensions.Count - 1
                            If mvarMemberWithMeasures <> "" Then mvarMemberWithMeasures &= ","

                            ' The same ordinal comparison as in the column case marks where the
                            ' MEASURE_| placeholder goes in the row tuple.
                            If mvarHeirarchy.UniqueName.Equals(mvarRowDimensions(mvarCounter)) = False Then
                                mvarMemberWithMeasures &= mvarRowDimensions(mvarCounter) & ".CurrentMember"
                                mvarRowDimensionsA.Add(mvarRowDimensions(mvarCounter))
                            Else
                                ' se busca la medida
                                mvarMemberWithMeasures &= "MEASURE_|"
                            End If
                        Next

                        If mvarMemberWithMeasures <> "" Then
                            mvarMemberWithMeasures = "(" & mvarMemberWithMeasures & ")"
                        End If

                        If mvarRowDimensionsA.Count > 0 Then
                            mvarTotalSetClause = ""
                            Dim mvarTotalSetClauseInternal As String = ""

                            ' The CrossJoin nesting matches the column case, except that each
                            ' hierarchy's text comes from GetExtractString on axis 1, the row
                            ' axis.
                            Select Case mvarRowDimensionsA.Count
                                Case 1
                                    mvarTotalSetClauseInternal &= "{|"
                                    mvarTotalSetClauseInternal &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarRowDimensionsA(0)) & "|"
                                    mvarTotalSetClauseInternal &= "}|"
                                Case 2
                                    mvarTotalSetClauseInternal &= "CrossJoin|"
                                    mvarTotalSetClauseInternal &= "(|"
                                    mvarTotalSetClauseInternal &= "{|"
                                    mvarTotalSetClauseInternal &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarRowDimensionsA(0)) & "|"
                                    mvarTotalSetClauseInternal &= "}|"
                                    mvarTotalSetClauseInternal &= ",|"
                                    mvarTotalSetClauseInternal &= "{|"
                                    mvarTotalSetClauseInternal &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarRowDimensionsA(1)) & "|"
                                    mvarTotalSetClauseInternal &= "}|"
                                    mvarTotalSetClauseInternal &= ")|"

                                Case Is > 2
                                    Dim mvarTotalSetClauseP2 As String = ""
                                    mvarTotalSetClauseP2 &= "CrossJoin|"
                                    mvarTotalSetClauseP2 &= "(|"
                                    mvarTotalSetClauseP2 &= "{|"
                                    mvarTotalSetClauseP2 &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarRowDimensionsA(0)) & "|"
                                    mvarTotalSetClauseP2 &= "}|"
                                    mvarTotalSetClauseP2 &= ",|"
                                    mvarTotalSetClauseP2 &= "{|"
                                    mvarTotalSetClauseP2 &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarRowDimensionsA(1)) & "|"
                                    mvarTotalSetClauseP2 &= "}|"
                                    mvarTotalSetClauseP2 &= ")|"

                                    Dim mvarCountProperties As Integer = mvarRowDimensionsA.Count - 3
                                    ' With three or more row hierarchies this value is at least
                                    ' zero, so the opening CrossJoin tokens and the closing parts
                                    ' are always emitted in equal numbers.
                                    If mvarCountProperties >= 0 Then

                                        ' luego de garantizar que lo antes mencionado existe
                                        ' ya es posible hacer esta incrusta

                                        ' pasa entre cada uno de los elementos, para buildear 
                                        ' esta parte del mdx
                                        ' -----------------------------------------------------------------
                                        For mvarCounter As Integer = 2 To (mvarRowDimensionsA.Count - 1)
                                            mvarTotalSetClauseInternal &= "CrossJoin|"
                                            mvarTotalSetClauseInternal &= "(|"
                                        Next

                                        mvarTotalSetClauseInternal &= mvarTotalSetClauseP2

                                        For mvarCounter As Integer = 2 To (mvarRowDimensionsA.Count - 1)
                                            mvarTotalSetClauseInternal &= ",|"
                                            mvarTotalSetClauseInternal &= "{|"
                                            mvarTotalSetClauseInternal &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarRowDimensionsA(mvarCounter)) & "|"
                                            mvarTotalSetClauseInternal &= "}|"
                                            mvarTotalSetClauseInternal &= ")|"
                                        Next
                                    End If
                            End Select

                            ' la especificacion de crear un nuevo set que sume todos
                            ' los elementos del set
                            mvarTotalSet &= "TotalSet"
                            mvarTotalSet = Me.GetSetUniqueName(mvarTotalSet, mvarBaseQueryTableResult)
                            If mvarTotalSet = "" Then Exit Sub

                            ' Here the column set takes the opposite-axis role. Because the column
                            ' set was required earlier, the name and clause checked here are
                            ' non-empty whenever this point is reached.
                            If mvarColumnSet <> "" AndAlso mvarColumnSetClause <> "" Then
                                mvarTotalSetClause &= "SET|"
                                mvarTotalSetClause &= mvarTotalSet & "|"
                                mvarTotalSetClause &= "AS|"
                                mvarTotalSetClause &= "'|"
                                mvarTotalSetClause &= "CrossJoin|"
                                mvarTotalSetClause &= "(|"
                                mvarTotalSetClause &= mvarColumnSet & "|"
                                mvarTotalSetClause &= ",|"
                                mvarTotalSetClause &= mvarTotalSetClauseInternal & "|"
                                mvarTotalSetClause &= ")|"
                                mvarTotalSetClause &= "'|"
                            Else
                                mvarTotalSetClause &= "SET|"
                                mvarTotalSetClause &= mvarTotalSet & "|"
                                mvarTotalSetClause &= "AS|"
                                mvarTotalSetClause &= "'|"
                                mvarTotalSetClause &= mvarTotalSetClauseInternal & "|"
                                mvarTotalSetClause &= "'|"
                            End If
                        End If

                    Else
                        ' When only the measures are on the row axis, each cell is divided by the
                        ' measure's sum across the column set.
                        mvarMemberWithMeasures = "MEASURE_|"

                        ' la especificacion de crear un nuevo set que sume todos
                        ' los elementos del set
                        mvarTotalSet &= "TotalSet"
                        mvarTotalSet = GetSetUniqueName(mvarTotalSet, mvarBaseQueryTableResult)
                        If mvarTotalSet = "" Then Exit Sub

                        mvarTotalSetClause &= "SET|"
                        mvarTotalSetClause &= mvarTotalSet & "|"
                        mvarTotalSetClause &= "AS|"
                        mvarTotalSetClause &= "'|"
                        mvarTotalSetClause &= mvarColumnSet & "|"
                        mvarTotalSetClause &= "'|"
                    End If

            End Select


            ' el nuevo miembro que va a aparecer
            ' -----------------------------------
            Dim mvarMeasures As String = "" ' con las medidas
            ' One calculated member is built per measure of the base query, and the measures list
            ' collects each original measure followed by its percentage member. With measures M1
            ' and M2 the list reads M1, M1 percent, M2, M2 percent, separated by ",|".
            Dim mvarMember As String = "" ' la definicion del miembro
            For Each mvarMeasure As QueryMeasure In mvarBaseQueryTableResult.QueryMeasures
                If mvarMeasures <> "" Then mvarMeasures &= ",|"
                mvarMeasures &= mvarMeasure.MeasureName

                ' The clicked member's caption is no longer needed, so the variable is reused for
                ' the new member's name. The measure's caption with " % mSet" appended is made
                ' unique under [Measures] by GetMemberUniqueName against the base query.
                mvarMemberCaption = mvarMeasure.MeasureCaption
                mvarMemberCaption &= " % mSet"
                mvarMemberCaption = Me.GetMemberUniqueName("[Measures]", mvarMemberCaption, mvarBaseQueryTableResult)
                ' An empty name ends the whole handler, even if earlier measures already produced
                ' members.
                If mvarMemberCaption = "" Then Exit Sub

                mvarMeasures &= ",|"
                mvarMeasures &= mvarMemberCaption

                mvarMember = ""
                mvarMember &= "'|"

                ' If the measure's sum over the total set is zero, the result is NULL; if the
                ' current tuple's value is zero, it is also NULL; otherwise the tuple is divided
                ' by the sum. With a tuple value of 25 and a set sum of 200, the member yields
                ' 0.125.
                mvarMember &= "IIF(SUM(TOTAL_SET_|,MEASURE_|)<>0," & _
                              "IIF(TUPLE_| = 0,NULL,TUPLE_| / SUM(TOTAL_SET_|,MEASURE_|))" & _
                              ",NULL)"

                mvarMember &= "'|"
                ' The PERCENT format string displays the 0.125 from the example above as 12.50%.
                mvarMember &= ",FORMAT_STRING='PERCENT'|"
                ' The placeholders are replaced only when both the total set name and the tuple
                ' exist. Otherwise the member keeps the literal MEASURE_|, TOTAL_SET_| and TUPLE_|
                ' tokens.
                If mvarTotalSet <> "" AndAlso mvarMemberWithMeasures <> "" Then
                    ' Replace with start 1 and count -1 replaces every occurrence, with a
                    ' case-sensitive comparison. The tuple gets its own copy of the current
                    ' measure name, so each member divides its own measure.
                    mvarMember = Replace(mvarMember, "MEASURE_|", mvarMeasure.MeasureName, 1, -1, CompareMethod.Binary)
                    mvarMember = Replace(mvarMember, "TOTAL_SET_|", mvarTotalSet, 1, -1, CompareMethod.Binary)
                    mvarMember = Replace(mvarMember, "TUPLE_|", Replace(mvarMemberWithMeasures, "MEASURE_|", mvarMeasure.MeasureName, 1, -1, CompareMethod.Binary), 1, -1, CompareMethod.Binary)
                End If
                ' The member is written as MEMBER, name, AS, then the quoted formula followed by
                ' the FORMAT_STRING token. Members are joined with a pipe into one WITH text.
                mvarMember = "MEMBER|" & mvarMemberCaption & "|AS|" & mvarMember
                If mvarWithClause <> "" Then mvarWithClause &= "|"
                mvarWithClause &= mvarMember
            Next

            Dim mvarColumnsClause As String = ""
            Dim mvarRowsClause As String = ""

            ' The axis that holds the clicked measure is rebuilt around the extended measures
            ' list. The other axis simply repeats its named set, keeping its NON EMPTY setting and
            ' dimension properties from the base query.
            Select Case mvarTableAxisIndex
                Case TableAxisIndexEnum.Column
                    ' The rows only repeat their named set here, so every row of the base query is
                    ' kept as it was.
                    If mvarRowQueryHierarchies <> "" Then
                        mvarRowsClause = ""
                        If mvarBaseQueryTableResult.IsNonEmptyDefinedOnRow Then
                            mvarRowsClause &= "NON EMPTY|"
                        End If
                        mvarRowsClause &= mvarRowSet & "|"
                        If mvarRowDimensionProperties <> "" Then
                            mvarRowsClause &= "DIMENSION PROPERTIES|"
                            mvarRowsClause &= mvarRowDimensionProperties & "|"
                        End If
                    End If

                    ' The column axis is rebuilt only when both the column text and the measures
                    ' list exist; otherwise the columns clause stays empty and the handler ends
                    ' before any MDX is assembled.
                    If mvarColumnQueryHierarchies <> "" AndAlso mvarMeasures <> "" Then
                        Dim mvarColumnDimensions As New CPStrings
                        mvarBaseQueryTableResult.ExtractColumnDimensions(mvarColumnDimensions, True)

                        mvarColumnsClause = ""
                        If mvarColumnDimensions IsNot Nothing AndAlso mvarColumnDimensions.Count > 0 Then
                            If mvarBaseQueryTableResult.IsNonEmptyDefinedOnColumn Then
                                mvarColumnsClause &= "NON EMPTY|"
                            End If
                            ' With a single column hierarchy, the measures are the whole axis, so
                            ' the clause is just the braced list of original and percentage
                            ' measures.
                            Select Case mvarColumnDimensions.Count
                                Case 1
                                    mvarColumnsClause &= "{|"
                                    mvarColumnsClause &= mvarMeasures & "|"
                                    mvarColumnsClause &= "}|"
                                Case 2
                                    mvarColumnsClause &= "CrossJoin|"
                                    mvarColumnsClause &= "(|"

                                    ' se obtiene el qhc complementario
                                    Dim mvarCounter As Integer = 0
                                    ' The loop finds the position of the measures hierarchy among
                                    ' the column hierarchies. If it is not found, the counter ends
                                    ' equal to the count.
                                    Do While mvarCounter <= (mvarColumnDimensions.Count - 1)
                                        If mvarColumnDimensions(mvarCounter).Equals(mvarHeirarchy.UniqueName) Then
                                            Exit Do
                                        End If
                                        mvarCounter += 1
                                    Loop

                                    ' aqui se decide si se manda una o dos dimensiones
                                    ' ----------------------------------------------
                                    If mvarCounter = 0 Then
                                        ' When the measures come first, they are crossed with the
                                        ' other hierarchy's extract text; in any other case,
                                        ' including no match, the first hierarchy comes first and
                                        ' the measures follow.
                                        mvarColumnsClause &= "{|"
                                        mvarColumnsClause &= mvarMeasures & "|"
                                        mvarColumnsClause &= "}|"
                                        mvarColumnsClause &= ",|"
                                        mvarColumnsClause &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarColumnDimensions(mvarColumnDimensions.Count - 1))
                                    Else
                                        mvarColumnsClause &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarColumnDimensions(0))
                                        mvarColumnsClause &= ",|"
                                        mvarColumnsClause &= "{|"
                                        mvarColumnsClause &= mvarMeasures & "|"
                                        mvarColumnsClause &= "}|"
                                    End If

                                    mvarColumnsClause &= ")|"
                                Case Is > 2
                                    Dim mvarCounter As Integer = 0
                                    Do While mvarCounter <= (mvarColumnDimensions.Count - 1)
                                        If mvarColumnDimensions(mvarCounter).Equals(mvarHeirarchy.UniqueName) Then
                                            Exit Do
                                        End If
                                        mvarCounter += 1
                                    Loop

                                    ' aqui se decide si se manda una o dos dimensiones
                                    ' ----------------------------------------------
                                    Dim mvarCJ As String = ""
                                    ' For three or more column hierarchies, the measures keep
                                    ' their original position. At position 0 they are crossed with
                                    ' all the others, at the last position all the others are
                                    ' crossed with them, and at a middle position a nested
                                    ' CrossJoin is built.
                                    If mvarCounter = 0 Then
                                        ' las dos primeras dimensiones complementarias pasan
                                        ' a ser la ultima y el member, y las que siguen
                                        ' ------------------------------------------------
                                        mvarColumnsClause &= "CrossJoin|"
                                        mvarColumnsClause &= "(|"
                                        mvarColumnsClause &= "{|"
                                        mvarColumnsClause &= mvarMeasures & "|"
                                        mvarColumnsClause &= "}|"
                                        mvarColumnsClause &= ",|"
                                        For mvarCounter2 As Integer = 1 To (mvarColumnDimensions.Count - 1)
                                            If mvarCJ <> "" Then mvarCJ &= ","
                                            mvarCJ &= mvarColumnDimensions(mvarCounter2)
                                        Next
                                        ' GetExtractString is given the remaining hierarchy names
                                        ' joined by plain commas as one string, for example
                                        ' "[B],[C]" when the measures were first among [Measures],
                                        ' [B] and [C].
                                        mvarColumnsClause &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarCJ)
                                        mvarColumnsClause &= ")|"
                                    ElseIf mvarCounter = (mvarColumnDimensions.Count - 1) Then
                                        mvarColumnsClause &= "CrossJoin|"
                                        mvarColumnsClause &= "(|"

                                        For mvarCounter2 As Integer = 0 To (mvarColumnDimensions.Count - 2)
                                            If mvarCJ <> "" Then mvarCJ &= ","
                                            mvarCJ &= mvarColumnDimensions(mvarCounter2)
                                        Next
                                        mvarColumnsClause &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarCJ)

                                        mvarColumnsClause &= ",|"
                                        mvarColumnsClause &= "{|"
                                        mvarColumnsClause &= mvarMeasures & "|"
                                        mvarColumnsClause &= "}|"
                                        mvarColumnsClause &= ")|"
                                    Else
                                        ' The innermost CrossJoin always takes the first
                                        ' hierarchy, with either the measures or the second
                                        ' hierarchy. With [A], the measures, [B] and [C], the
                                        ' result is
                                        ' CrossJoin(CrossJoin(CrossJoin([A],{measures}),[B]),[C]).
                                        Dim mvarCJI As String = ""
                                        mvarCJI &= "CrossJoin|"
                                        mvarCJI &= "(|"
                                        mvarCJI &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarColumnDimensions(0))
                                        mvarCJI &= ",|"
                                        If mvarCounter = 1 Then
                                            mvarCJI &= "{|"
                                            mvarCJI &= mvarMeasures & "|"
                                            mvarCJI &= "}|"
                                        Else
                                            mvarCJI &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarColumnDimensions(1))
                                        End If
                                        mvarCJI &= ")|"
                                        Dim mvarCountProperties As Integer = mvarColumnDimensions.Count - 3
                                        If mvarCountProperties >= 0 Then

                                            ' luego de garantizar que lo antes mencionado existe
                                            ' ya es posible hacer esta incrusta

                                            ' pasa entre cada uno de los elementos, para buildear 
                                            ' esta parte del mdx
                                            ' -----------------------------------------------------------------
                                            For mvarCounter2 As Integer = 2 To mvarColumnDimensions.Count - 1
                                                ' One opening CrossJoin is added for each hierarchy
                                                ' from the third onward, before the inner text, to
                                                ' match the closing parenthesis the second loop adds
                                                ' after each of those hierarchies.
                                                mvarColumnsClause &= "CrossJoin|"
                                                mvarColumnsClause &= "(|"
                                            Next
                                            mvarColumnsClause &= mvarCJI
                                            For mvarCounter2 As Integer = 2 To mvarColumnDimensions.Count - 1
                                                Dim mvarOperator As String = mvarColumnDimensions(mvarCounter2)
                                                mvarColumnsClause &= ",|"
                                                ' A hierarchy from the third position onward that
                                                ' matches the measures hierarchy is replaced by the
                                                ' braced measures list; any other hierarchy is
                                                ' placed through its extract text on axis 0.
                                                If mvarOperator.Equals(mvarHeirarchy.UniqueName) Then
                                                    mvarColumnsClause &= "{|"
                                                    mvarColumnsClause &= mvarMeasures & "|"
                                                    mvarColumnsClause &= "}|"
                                                Else
                                                    mvarColumnsClause &= mvarBaseQueryTableResult.QueryAxisObjects(0).GetExtractString(mvarOperator)
                                                End If
                                                mvarColumnsClause &= ")|"
                                            Next
                                        End If
                                    End If
                            End Select
                        End If
                        ' The base column dimension properties are appended only to a non-empty
                        ' clause, so a failed rebuild does not leave a stray DIMENSION PROPERTIES
                        ' token.
                        If mvarColumnsClause <> "" AndAlso mvarColumnDimensionProperties <> "" Then
                            mvarColumnsClause &= "DIMENSION PROPERTIES|"
                            mvarColumnsClause &= mvarColumnDimensionProperties & "|"
                        End If
                    End If

                ' This is the mirror of the column case: the columns repeat their named set, and
                ' the row axis is rebuilt around the measures list.
                Case TableAxisIndexEnum.Row
                    If mvarColumnQueryHierarchies <> "" Then
                        mvarColumnsClause = ""
                        ' NON EMPTY is repeated only if the base query had it on its column axis,
                        ' so the new query hides the same empty columns as before.
                        If mvarBaseQueryTableResult.IsNonEmptyDefinedOnColumn Then
                            mvarColumnsClause &= "NON EMPTY|"
                        End If
                        mvarColumnsClause &= mvarColumnSet & "|"
                        If mvarColumnDimensionProperties <> "" Then
                            mvarColumnsClause &= "DIMENSION PROPERTIES|"
                            mvarColumnsClause &= mvarColumnDimensionProperties & "|"
                        End If
                    End If

                    If mvarRowQueryHierarchies <> "" AndAlso mvarMeasures <> "" Then
                        Dim mvarRowDimensions As New CPStrings
                        mvarBaseQueryTableResult.ExtractRowDimensions(mvarRowDimensions, True)

                        mvarRowsClause = ""
                        If mvarRowDimensions IsNot Nothing AndAlso mvarRowDimensions.Count > 0 Then
                            If mvarBaseQueryTableResult.IsNonEmptyDefinedOnRow Then
                                mvarRowsClause &= "NON EMPTY|"
                            End If
                            ' The row rebuild follows the same position rules as the column
                            ' rebuild, but takes each hierarchy's extract text from axis 1.
                            Select Case mvarRowDimensions.Count
                                Case 1
                                    mvarRowsClause &= "{|"
                                    mvarRowsClause &= mvarMeasures & "|"
                                    mvarRowsClause &= "}|"
                                Case 2
                                    mvarRowsClause &= "CrossJoin|"
                                    mvarRowsClause &= "(|"

                                    ' se obtiene el qhc complementario
                                    Dim mvarCounter As Integer = 0
                                    Do While mvarCounter <= (mvarRowDimensions.Count - 1)
                                        If mvarRowDimensions(mvarCounter).Equals(mvarHeirarchy.UniqueName) Then
                                            Exit Do
                                        End If
                                        mvarCounter += 1
                                    Loop

                                    ' aqui se decide si se manda una o dos dimensiones
                                    ' ----------------------------------------------
                                    If mvarCounter = 0 Then
                                        mvarRowsClause &= "{|"
                                        mvarRowsClause &= mvarMeasures & "|"
                                        mvarRowsClause &= "}|"
                                        mvarRowsClause &= ",|"
                                        mvarRowsClause &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarRowDimensions(mvarRowDimensions.Count - 1))
                                    Else
                                        mvarRowsClause &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarRowDimensions(0))
                                        mvarRowsClause &= ",|"
                                        mvarRowsClause &= "{|"
                                        mvarRowsClause &= mvarMeasures & "|"
                                        mvarRowsClause &= "}|"
                                    End If

                                    mvarRowsClause &= ")|"
                                Case Is > 2
                                    Dim mvarCounter As Integer = 0
                                    Do While mvarCounter <= (mvarRowDimensions.Count - 1)
                                        If mvarRowDimensions(mvarCounter).Equals(mvarHeirarchy.UniqueName) Then
                                            Exit Do
                                        End If
                                        mvarCounter += 1
                                    Loop

                                    ' aqui se decide si se manda una o dos dimensiones
                                    ' ----------------------------------------------
                                    Dim mvarCJ As String = ""
                                    If mvarCounter = 0 Then
                                        ' las dos primeras dimensiones complementarias pasan
                                        ' a ser la ultima y el member, y las que siguen
                                        ' ------------------------------------------------
                                        mvarRowsClause &= "CrossJoin|"
                                        mvarRowsClause &= "(|"
                                        mvarRowsClause &= "{|"
                                        mvarRowsClause &= mvarMeasures & "|"
                                        mvarRowsClause &= "}|"
                                        mvarRowsClause &= ",|"
                                        For mvarCounter2 As Integer = 1 To (mvarRowDimensions.Count - 1)
                                            If mvarCJ <> "" Then mvarCJ &= ","
                                            mvarCJ &= mvarRowDimensions(mvarCounter2)
                                        Next
                                        ' As in the column case, the remaining row hierarchy names
                                        ' are joined with plain commas and handed to
                                        ' GetExtractString as a single argument.
                                        mvarRowsClause &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarCJ)
                                        mvarRowsClause &= ")|"
                                    ElseIf mvarCounter = (mvarRowDimensions.Count - 1) Then
                                        mvarRowsClause &= "CrossJoin|"
                                        mvarRowsClause &= "(|"

                                        For mvarCounter2 As Integer = 0 To (mvarRowDimensions.Count - 2)
                                            If mvarCJ <> "" Then mvarCJ &= ","
                                            mvarCJ &= mvarRowDimensions(mvarCounter2)
                                        Next
                                        mvarRowsClause &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarCJ)

                                        mvarRowsClause &= ",|"
                                        mvarRowsClause &= "{|"
                                        mvarRowsClause &= mvarMeasures & "|"
                                        mvarRowsClause &= "}|"
                                        mvarRowsClause &= ")|"
                                    Else
                                        Dim mvarCJI As String = ""
                                        mvarCJI &= "CrossJoin|"
                                        mvarCJI &= "(|"
                                        mvarCJI &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarRowDimensions(0))
                                        mvarCJI &= ",|"
                                        If mvarCounter = 1 Then
                                            mvarCJI &= "{|"
                                            mvarCJI &= mvarMeasures & "|"
                                            mvarCJI &= "}|"
                                        Else
                                            mvarCJI &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarRowDimensions(1))
                                        End If
                                        mvarCJI &= ")|"
                                        Dim mvarCountProperties As Integer = mvarRowDimensions.Count - 3
                                        If mvarCountProperties >= 0 Then

                                            ' luego de garantizar que lo antes mencionado existe
                                            ' ya es posible hacer esta incrusta

                                            ' pasa entre cada uno de los elementos, para buildear 
                                            ' esta parte del mdx
                                            ' -----------------------------------------------------------------
                                            For mvarCounter2 As Integer = 2 To mvarRowDimensions.Count - 1
                                                mvarRowsClause &= "CrossJoin|"
                                                mvarRowsClause &= "(|"
                                            Next
                                            mvarRowsClause &= mvarCJI
                                            For mvarCounter2 As Integer = 2 To mvarRowDimensions.Count - 1
                                                Dim mvarOperator As String = mvarRowDimensions(mvarCounter2)
                                                mvarRowsClause &= ",|"
                                                ' A row hierarchy at the third position or later
                                                ' that matches the measures hierarchy gets the
                                                ' braced measures list instead of its extract text.
                                                If mvarOperator.Equals(mvarHeirarchy.UniqueName) Then
                                                    mvarRowsClause &= "{|"
                                                    mvarRowsClause &= mvarMeasures & "|"
                                                    mvarRowsClause &= "}|"
                                                Else
                                                    mvarRowsClause &= mvarBaseQueryTableResult.QueryAxisObjects(1).GetExtractString(mvarOperator)
                                                End If
                                                mvarRowsClause &= ")|"
                                            Next
                                        End If
                                    End If
                            End Select
                        End If
                        ' The base row dimension properties are re-attached after the rebuilt axis
                        ' set, in the same way as for columns.
                        If mvarRowsClause <> "" AndAlso mvarRowDimensionProperties <> "" Then
                            mvarRowsClause &= "DIMENSION PROPERTIES|"
                            mvarRowsClause &= mvarRowDimensionProperties & "|"
                        End If
                    End If
            End Select

            ' si no se encuentra ningun miembro valido, es mejos salir que
            ' mostrar error alguno.
            ' ---------------------------------------------------------------
            If mvarColumnsClause = "" Then Exit Sub

            ' The WITH part declares the base query's own WITH text first, then the row set, the
            ' column set, the total set and finally the percentage members. Each later declaration
            ' references names declared before it.
            Dim mvarClauses As String = ""
            If mvarBaseQueryTableResult.WithClause <> "" Then
                mvarClauses &= "WITH|" & mvarBaseQueryTableResult.WithClause & "|"
            End If
            If mvarRowSetClause <> "" Then
                ' The "WITH|" keyword is added only once, by whichever part is the first to be
                ' non-empty.
                If mvarClauses = "" Then mvarClauses &= "WITH|"
                mvarClauses &= mvarRowSetClause & "|"
            End If
            If mvarColumnSetClause <> "" Then
                If mvarClauses = "" Then mvarClauses &= "WITH|"
                mvarClauses &= mvarColumnSetClause & "|"
            End If
            If mvarTotalSetClause <> "" Then
                If mvarClauses = "" Then mvarClauses &= "WITH|"
                mvarClauses &= mvarTotalSetClause & "|"
            End If

            If mvarWithMDX <> "" Then
                If mvarClauses = "" Then mvarClauses &= "WITH|"
                mvarClauses &= mvarWithMDX & "|"
            End If
            If mvarWithClause <> "" Then
                If mvarClauses = "" Then mvarClauses &= "WITH|"
                mvarClauses &= mvarWithClause & "|"
            End If
            If mvarClauses <> "" Then
                ' Only the WITH part is passed to GetWithMdx, before SELECT is appended, so the
                ' axis, FROM and WHERE parts never go through that call.
                mvarClauses = GetWithMdx(mvarClauses)
            End If
            ' The columns clause always goes on AXIS(0). AXIS(1) is added only when a rows clause
            ' was built, so a base query with a single axis stays single-axis.
            mvarClauses &= "SELECT|"
            mvarClauses &= mvarColumnsClause & "|"
            mvarClauses &= "ON AXIS(0)|"

            If mvarRowsClause <> "" Then
                mvarClauses &= ",|"
                mvarClauses &= mvarRowsClause & "|"
                mvarClauses &= "ON AXIS(1)|"
            End If

            mvarClauses &= "FROM|"
            ' The cube name and the WHERE slicer come from the base query, so the totals and
            ' percentages are computed in the same context as the displayed numbers.
            mvarClauses &= mvarBaseQueryTableResult.CubeName & "|"

            ' verifica si hay contexto
            ' -----------------------------------------------------------------------------------------------
            If mvarBaseQueryTableResult.WhereClause <> "" Then
                mvarClauses &= "WHERE|" & mvarBaseQueryTableResult.WhereClause
            End If

            ' optimiza el mdx, para que sea posible ver los numeros de los
            ' componentes dle mdx
            ' ---------------------------------------------------------------------------
            mvarClauses = CommonRoutines.OptimizeMdxCommand(mvarClauses)

            ' The CELL PROPERTIES part is appended after OptimizeMdxCommand, separated by line
            ' breaks, so that call never receives it.
            If mvarBaseQueryTableResult.CellPropertiesClause <> "" Then
                mvarClauses &= vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & mvarBaseQueryTableResult.CellPropertiesClause
            End If

            ' el mdx tiene el nombre del contexto...
            ' -----------------------------------------------------------------------------------
            If mvarQueryInternalBase IsNot Nothing Then
                ' Any previous internal history entry is dropped, so only the most recent
                ' percentage calculation is kept in this field.
                mvarQueryInternalBase = Nothing
            End If
            ' The new entry hangs under the same parent as the current query histories and is
            ' marked with the px_Calculation drill type.
            mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.px_Calculation)
            ' The short name strips "[Measures]", dots and square brackets from the clicked
            ' member's unique name. For example, "[Measures].[Sales Amount]" becomes "Sales
            ' Amount".
            mvarQueryInternalBase.ShortName = Replace(mvarMemberUniqueName, "[Measures]", "", 1, -1, CompareMethod.Binary)
            mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "", 1, -1, CompareMethod.Binary)
            mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "", 1, -1, CompareMethod.Binary)
            mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "", 1, -1, CompareMethod.Binary)
            mvarQueryInternalBase.ItemUniqueName = mvarMemberUniqueName
            ' The friendly name is the localized percent-in-set label followed by the short name
            ' in parentheses, such as "(Sales Amount)".
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_PERCENT_IN_SET_CALCULATIONS & "(" & mvarQueryInternalBase.ShortName & ")"

            ' se agrega la combinacion de sumar y promediar. Si esto no
            ' esta enpotnciado, obviar todo el proceso
            ' ---------------------------------------------------------------------------
            If Me.TestingMod_SumAndAverage Then
                ' The new MDX is saved both in the table style and on this object before
                ' AdditionalRowsAndColumnsCalculation runs. A later run of this handler can then
                ' restart from that text through the saved-base branch near the top.
                If mvarBaseQueryTableResult.TableOperationsList.Count > 0 Then
                    Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", mvarClauses)
                    Me.TableOperationsBaseMDX = mvarClauses
                    ' The returned text replaces the assembled MDX, so an empty result means
                    ' nothing is executed on the next line.
                    mvarClauses = AdditionalRowsAndColumnsCalculation(sender, e, mvarBaseQueryTableResult, mvarClauses)
                End If
            End If

            ' The finished query runs through ExecuteInternalQuery with False as its second
            ' argument, and only when the text is non-empty.
            If mvarClauses <> "" Then ExecuteInternalQuery(mvarClauses, False)
        Catch ex As Exception
            ' Exceptions from every step land here, including failures inside GetSetUniqueName,
            ' GetExtractString or ExecuteInternalQuery, except those in the measure copy loop,
            ' which are ignored above.
            GarroTix.Orion.Utility.E(ex)
        End Try
        Exit Sub
    End Sub
#End Region

End Class
End Namespace
