' Re-sorts the grid's row axis by the numeric measure under the mouse, or puts the rows back in
' hierarchy order, when a sort menu item is clicked. The handler checks the clicked item and its
' tagged cell, then finds the measure at the stored mouse row and column. It rebuilds an MDX
' statement from the current result's axes and its WITH, WHERE and cell-properties clauses. It
' then either forwards the request to the designer, or runs the statement as an internal query
' recorded in a new Order history entry.
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


#Region "Parameters to store current state"
#End Region

    ''' <summary>
    ''' The guards compare exact types with GetType Is, so a subclass of ToolStripMenuItem or of
    ''' Cell makes the handler return without doing anything.
    ''' </summary>
    Private Sub OnIsolateCellOrderFast(ByVal sender As Object, ByVal MyEvent As EventArgs)
        Dim mdx As String = ""
        Dim currentCell As Microsoft.AnalysisServices.AdomdClient.Cell
        Dim tsMenu As ToolStripMenuItem
        ' "ASC" stays as the operator when the menu text matches none of the captions below.
        Dim orderHasToDo As String = "ASC"
        Dim arrUniqueNames As String = ""
        If sender Is Nothing Then Return
        If sender.GetType Is GetType(ToolStripMenuItem) = False Then Return
        tsMenu = CType(sender, ToolStripMenuItem)
        If tsMenu Is Nothing Then Return
        If tsMenu.Tag Is Nothing Then Return
        If tsMenu.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) = False Then Return
        currentCell = CType(tsMenu.Tag, Microsoft.AnalysisServices.AdomdClient.Cell)

        Dim qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
        ' Any exception from the lookup is swallowed and treated like a missing measure. A
        ' non-numeric measure also ends the handler silently.
        Try
            qm = QueryTableResult.GetFastQueryMeasure(GridQueryControl, mvarMouseRow, mvarMouseCol)
        Catch ex As Exception
        End Try
        If qm Is Nothing Then Return
        If qm.IsNumeric = False Then Return


        ' The menu text is compared with the localized captions. The plain sort items give the
        ' hierarchy-breaking BASC or BDESC, the hierarchy items give ASC or DESC, and Hierarchize
        ' gives an empty operator, which selects the Hierarchize branch below.
        Select Case tsMenu.Text
            Case My.Resources.CubePlayerLocalization.MENU_ASCENDING
                orderHasToDo = "BASC"
            Case My.Resources.CubePlayerLocalization.MENU_ASCENDING_HIERARCHY
                orderHasToDo = "ASC"
            Case My.Resources.CubePlayerLocalization.MENU_DESCENDING
                orderHasToDo = "BDESC"
            Case My.Resources.CubePlayerLocalization.MENU_DESCENDING_HIERARCHY
                orderHasToDo = "DESC"
            Case My.Resources.CubePlayerLocalization.MENU_HIERARCHIZE
                orderHasToDo = ""
        End Select


        Dim RowsAxisNoProps As String = ""
        Dim ColumnsAxisNoProps As String = ""

        Dim propB As String = ""
        Dim propA As String = ""

        ' Axis 0 supplies the columns and axis 1 the rows. Both axis strings must be non-empty,
        ' otherwise the handler returns at the Else branch.
        If QueryTableResult.QueryAxisObjects.Count > 0 Then
            ColumnsAxisNoProps = QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
            propA = propA & QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
        End If

        If QueryTableResult.QueryAxisObjects.Count > 1 Then
            RowsAxisNoProps = QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
            propB = propB & QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
        End If

        If (RowsAxisNoProps <> "" AndAlso ColumnsAxisNoProps <> "") Then
            ' The parts are joined with pipe separators and passed to OptimizeMdxCommand, for
            ' example "SELECT|{cols}|ON
            ' AXIS(0)|,|Order|(|{rows}|,|([Y].[2020],[Measures].[Sales])|,|BDESC|)|ON
            ' AXIS(1)|FROM|[Cube]|".
            If QueryTableResult.WithClause <> "" Then mdx = mdx & "WITH|" & QueryTableResult.WithClause & "|"

            mdx = mdx & "SELECT|"
            If QueryTableResult.IsNonEmptyDefinedOnColumn Then mdx = mdx & "NON EMPTY|"

            mdx = mdx & ColumnsAxisNoProps & "|"

            If propA <> "" Then
                mdx = mdx & "DIMENSION PROPERTIES|"
                mdx = mdx & propA & "|"
            End If

            mdx = mdx & "ON AXIS(0)|"
            mdx = mdx & ",|"

            If QueryTableResult.IsNonEmptyDefinedOnRow Then mdx = mdx & "NON EMPTY|"

            If orderHasToDo <> "" Then
                mdx = mdx & "Order|"
                mdx = mdx & "(|"
                mdx = mdx & RowsAxisNoProps & "|"
                mdx = mdx & ",|"

                Dim el As Microsoft.AnalysisServices.AdomdClient.Member
                ' The members of the column under the mouse and the measure form one tuple, so the
                ' rows are ordered by the values in that single column.
                Dim elements As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers = QueryTableResult.GetFastDrillDownColumnElements(GridQueryControl, mvarMouseCol)
                Dim MeasureAndElements As String = ""

                If Not elements Is Nothing AndAlso elements.Count > 0 Then
                    For Each el In elements
                        If MeasureAndElements <> "" Then
                            MeasureAndElements = MeasureAndElements & ","
                            ' arrUniqueNames mirrors the tuple for the designer path. Names are
                            ' separated by "||" and the measure is marked with "€MEASURES€".
                            arrUniqueNames = arrUniqueNames & "||"
                        End If
                        MeasureAndElements = MeasureAndElements & el.UniqueName
                        arrUniqueNames = arrUniqueNames & el.UniqueName
                    Next
                End If

                ' A separator is added only when at least one column member came before the
                ' measure. With no members the tuple is just (measure).
                If MeasureAndElements <> "" Then
                    MeasureAndElements = MeasureAndElements & ","
                    arrUniqueNames = arrUniqueNames & "||"
                End If

                MeasureAndElements = MeasureAndElements & qm.MeasureName

                arrUniqueNames = arrUniqueNames & "€MEASURES€" & qm.MeasureName

                mdx = mdx & "(" & MeasureAndElements & ")|"
                mdx = mdx & ",|"
                mdx = mdx & orderHasToDo & "|"
                mdx = mdx & ")|"
            Else
                mdx = mdx & "Hierarchize|"
                mdx = mdx & "(|"
                mdx = mdx & RowsAxisNoProps & "|"
                mdx = mdx & ")|"
            End If

            If propB <> "" Then
                mdx = mdx & "DIMENSION PROPERTIES|"
                mdx = mdx & propB & "|"
            End If

            mdx = mdx & "ON AXIS(1)|"
            mdx = mdx & "FROM|"
            mdx = mdx & QueryTableResult.CubeName & "|"
            If QueryTableResult.WhereClause <> "" Then mdx = mdx & "WHERE|" & QueryTableResult.WhereClause
            mdx = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(mdx)
        Else
            Return
        End If


        CheckForDesigner()

        ' In designer mode the flag is reset and the request is forwarded with code "31" for
        ' Hierarchize or "32" for Order, and the handler returns without running a query. An
        ' exception there is reported through Utility.E, and the handler then goes on to run the
        ' query.
        If mvarSubMenuEvents Then
            If IsItDesigner Then
                Try
                    IsItDesigner = False

                    If orderHasToDo = "" Then
                        DesignerCommandClick(sender, Nothing, "Hierarchize", False, arrUniqueNames & "||€OPERATOR€" & orderHasToDo, Nothing, "31", "", Nothing, Nothing)
                        Return
                    ElseIf orderHasToDo <> "" Then
                        DesignerCommandClick(sender, Nothing, "Order", False, arrUniqueNames & "||€OPERATOR€" & orderHasToDo, Nothing, "32", "", Nothing, Nothing)
                        Return
                    End If
                Catch ex As Exception
                    GarroTix.Orion.Utility.E(ex)
                End Try
            End If
        End If

        If mdx <> "" Then
            ' The cell properties are appended after OptimizeMdxCommand, separated by CRLF lines
            ' instead of pipes.
            If QueryTableResult.CellPropertiesClause <> "" Then
                mdx = mdx & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause
            End If


            If Not mvarQueryInternalBase Is Nothing Then
                mvarQueryInternalBase = Nothing
            End If

            ' A new Order entry replaces the previous one under mvarQueryHistories.Parent. Its
            ' caption is, for example, "<MENU_ORDER> BDESC(Sales)", while Hierarchize leaves the
            ' operator blank.
            mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.Order)

            With mvarQueryInternalBase
                .ShortName = "Order"
                .ItemUniqueName = "Order"
                .FriendlyName = My.Resources.CubePlayerLocalization.MENU_ORDER & " " & orderHasToDo & "(" & qm.MeasureCaption & ")"
            End With

            Me.ExecuteInternalQuery(mdx, True)
        End If
    End Sub

    ''' <summary>
    ''' Private pass-through to the mvarTestFasterMenu field.
    ''' </summary>
    Private Property TestFasterMenu() As Boolean
        Get
            Return mvarTestFasterMenu
        End Get
        Set(ByVal value As Boolean)
            mvarTestFasterMenu = value
        End Set
    End Property

End Class
End Namespace
