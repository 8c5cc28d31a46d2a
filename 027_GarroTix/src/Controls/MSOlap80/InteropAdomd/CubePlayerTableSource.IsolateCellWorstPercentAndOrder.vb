' Context-menu handlers that rebuild the grid's current MDX query around one clicked cell and then
' run the new query. Each full handler reads the QueryTableCell held in the menu item's Tag. It
' copies the column set, row set, WITH, WHERE, cube name and cell properties from
' QueryTableResult, then wraps the row set in BottomPercent, Order or Hierarchize. BottomPercent
' and Order are keyed on the cell's column members and measure. The pieces are joined with "|" and
' passed to CommonRoutines.OptimizeMdxCommand, a fresh QueryHistory is stored in
' mvarQueryInternalBase, and ExecuteInternalQuery runs the statement; the min and max handlers
' only forward to OnIsolateCellMinMaxFast with a comparison operator.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Utilities
Imports C1.Win.C1FlexGrid

Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Windows.Forms

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource
        Implements IQueryGridSyle

#Region " ContextMenu "

        ''' <summary>
        ''' Limits the rows to those that BottomPercent returns: the lowest-valued row members whose
        ''' running total reaches N percent of the total, measured at the clicked cell's column
        ''' position. N comes from the menu caption or from DialogSelectLag.
        ''' </summary>
        Private Sub OnIsolateCellWorstPercent(ByVal sender As Object, ByVal MyEvent As System.EventArgs)

            '◄2011.03.23
            ' As from IsolateCellMenu click event, 
            Dim mdxCmd As String = "" ' this is the MDX statement we need to create.
            ' A caption that matches no Case leaves this default of 10 in place.
            Dim intOrderNumber As Integer = 10 ' Default order number = 10%
            '2011.03.23►

            If sender Is Nothing Then Exit Sub
            ' These checks compare exact types, so a subclass of ToolStripMenuItem, or a subclass
            ' of QueryTableCell in Tag, is rejected and the handler silently does nothing.
            If Not (sender.GetType Is GetType(ToolStripMenuItem)) Then Exit Sub
            Dim ItmSender As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            If ItmSender Is Nothing Then Exit Sub
            If ItmSender.Tag Is Nothing Then Exit Sub
            If Not (ItmSender.Tag.GetType Is GetType(QueryTableCell)) Then Exit Sub

            Dim qryTableCell As QueryTableCell = CType(ItmSender.Tag, QueryTableCell)

            ' The item's Text doubles as the parameter, so the numeric captions give the
            ' percentage directly; for example, "15" becomes BottomPercent(..., 15, ...).
            Dim strCaption As String = ItmSender.Text

            Select Case strCaption

                '2011.03.23
                Case "5"

                    intOrderNumber = 5

                Case "10"

                    intOrderNumber = 10

                Case "15"

                    intOrderNumber = 15

                Case "20"

                    intOrderNumber = 20

                Case "25"

                    intOrderNumber = 25

                ' This is the only branch that asks the user; the captions are compared with the
                ' localized resource text, so the menu must use that same string.
                Case My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS

                    intOrderNumber = 0 ' intOrderNumber(0) implies that user cancelled this dialog return through Cancel button.

                    Dim dlgSelectLag As New GarroTix.Controls.MSOlap80.InteropAdomd.DialogSelectLag

                    With dlgSelectLag

                        .Text = My.Resources.CubePlayerLocalization.MENU_WORST

                        .LabelPeriods.Text = "%"

                        ' The input is capped at 100 because the value is used as a percentage.
                        .NUDIndex.Maximum = 100

                        .ShowDialog()

                        ' Only an OK result copies Index; otherwise the 0 set above remains and
                        ' the method exits before any query is built.
                        If .DialogOk Then

                            intOrderNumber = .Index

                        End If

                        .Close()

                        .Dispose()
                        dlgSelectLag = Nothing

                    End With

                    '2011.03.23►

            End Select

            '2011.03.23
            ' If no order number has been selected, then exit this command.
            If intOrderNumber = 0 Then Exit Sub

            Dim crowContextPropsCmd As String = ""
            Dim FrowMdxCmd As String = ""
            Dim CrowMdxCmd As String = ""
            Dim contextPropsCmd As String = ""

            ' Axis 0 supplies the column set and axis 1 the row set. Each is taken without its
            ' DIMENSION PROPERTIES, which are kept apart so they can be re-emitted after the
            ' wrapped set.
            If QueryTableResult.QueryAxisObjects.Count > 0 Then
                FrowMdxCmd = QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                contextPropsCmd &= QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
            End If

            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                CrowMdxCmd = QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                crowContextPropsCmd &= QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
            End If

            ' Both axes are required; a result with fewer than two axes, or with an empty set
            ' text, exits without running anything.
            If CrowMdxCmd <> "" AndAlso FrowMdxCmd <> "" Then

                If QueryTableResult.WithClause <> "" Then

                    mdxCmd &= "WITH|" & QueryTableResult.WithClause & "|"

                End If

                mdxCmd &= "SELECT|"
                If QueryTableResult.IsNonEmptyDefinedOnColumn Then

                    mdxCmd &= "NON EMPTY|"
                End If

                mdxCmd &= FrowMdxCmd & "|"

                '2010.07.27 Layout►

                '◄2010.07.27 Layout
                If contextPropsCmd <> "" Then

                    mdxCmd &= "DIMENSION PROPERTIES|"
                    mdxCmd &= contextPropsCmd & "|"
                End If

                ' The statement takes the shape: [WITH ...] SELECT [NON EMPTY] columns [DIMENSION
                ' PROPERTIES ...] ON AXIS(0), [NON EMPTY] wrapped rows [DIMENSION PROPERTIES ...]
                ' ON AXIS(1) FROM cube [WHERE ...].
                mdxCmd &= "ON AXIS(0)|"
                mdxCmd &= ",|"

                If QueryTableResult.IsNonEmptyDefinedOnRow Then

                    mdxCmd &= "NON EMPTY|"

                End If

                ' With N = 15 the row set becomes BottomPercent(rows, 15, tuple), where the tuple
                ' built below picks the clicked cell's column and measure.
                mdxCmd &= "BottomPercent|"
                mdxCmd &= "(|"

                mdxCmd &= CrowMdxCmd & "|"

                mdxCmd &= ",|"

                mdxCmd &= intOrderNumber.ToString() & "|"

                mdxCmd &= ",|"

                '2010.07.27 Layout►

                '◄2010.07.27 Layout
                Dim qryBlock As Object = qryTableCell.CellMembers
                '2010.07.27 Layout►
                Dim strTempCrows As String = ""

                ' Only the clicked cell's members on the column axis are kept, and the measure is
                ' appended last. For example, [Product].[Bikes] and [Region].[North] with
                ' [Measures].[Sales] give
                ' "([Product].[Bikes],[Region].[North],[Measures].[Sales])", while no column
                ' members give "([Measures].[Sales])".
                If qryBlock IsNot Nothing AndAlso qryBlock.GetType Is GetType(QueryTableParserMembers) Then

                    Dim qrams As QueryTableParserMembers = CType(qryBlock, QueryTableParserMembers)

                    If qrams.Count > 0 Then

                        For Each qram As QueryTableParserMember In qrams

                            If qram.TableAxisIndex = TableAxisIndexEnum.Columns Then

                                If strTempCrows <> "" Then

                                    strTempCrows &= ","

                                End If

                                strTempCrows &= qram.UniqueName

                            End If

                        Next

                    End If

                End If

                ' A comma is added only when members precede the measure, so the tuple never
                ' starts with a comma.
                If strTempCrows <> "" Then

                    strTempCrows &= ","

                End If

                strTempCrows &= qryTableCell.CellMeasure

                mdxCmd &= "(" & strTempCrows & ")|"

                mdxCmd &= ")|"

                ' The row-axis properties follow the wrapped set, so they apply to the
                ' BottomPercent result rather than to the bare row set.
                If crowContextPropsCmd <> "" Then

                    mdxCmd &= "DIMENSION PROPERTIES|"
                    mdxCmd &= crowContextPropsCmd & "|"

                End If

                mdxCmd &= "ON AXIS(1)|"
                mdxCmd &= "FROM|"
                mdxCmd &= QueryTableResult.CubeName & "|"

                ' WHERE is the last piece and gets no trailing "|".
                If QueryTableResult.WhereClause <> "" Then

                    mdxCmd &= "WHERE|" & QueryTableResult.WhereClause
                End If

                ' The "|"-delimited text is handed over here; the CELL PROPERTIES clause is added
                ' only after this call and uses line breaks instead of "|".
                mdxCmd = CommonRoutines.OptimizeMdxCommand(mdxCmd)
                '2010.07.27 Layout►

            Else

                Exit Sub

            End If
            '◄2010.08.20 Layout Properties
            If mdxCmd <> "" Then

                If QueryTableResult.CellPropertiesClause <> "" Then

                    mdxCmd &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause

                End If

                ' The previous history object is replaced with one parented to
                ' mvarQueryHistories.Parent and typed Expand. With N = 15 the FriendlyName ends in
                ' "%( 15 )".
                If Not (mvarQueryInternalBase Is Nothing) Then

                    mvarQueryInternalBase = Nothing

                End If

                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.Expand)
                With mvarQueryInternalBase

                    .ShortName = "Worst"

                    .ItemUniqueName = "Worst"

                    '2011.03.23
                    .FriendlyName = My.Resources.CubePlayerLocalization.MENU_ISOLATE & "-" & My.Resources.CubePlayerLocalization.MENU_WORST & "%( " & intOrderNumber.ToString & " )"
                    '2011.03.23►

                End With

                ' The second argument is False here, whereas the Order handler passes True.
                Call ExecuteInternalQuery(mdxCmd, False)

            End If
            '2010.08.20 Layout Properties►
        End Sub

        ''' <summary>
        ''' Re-sorts the rows by the clicked cell's value, or puts them back in hierarchy order,
        ''' following the same build-and-run path as the worst-percent handler.
        ''' </summary>
        Private Sub OnIsolateCellOrder(ByVal sender As Object, ByVal MyEvent As System.EventArgs)

            '◄2011.03.23
            ' As from IsolateCellMenu click event, 
            Dim mdxCmd As String = "" ' this is the MDX statement we need to create.
            ' A caption that matches no Case keeps "ASC".
            Dim strOrder As String = "ASC" ' 2010.07.28 Layout
            '2011.03.23►

            If sender Is Nothing Then Exit Sub
            If Not (sender.GetType Is GetType(ToolStripMenuItem)) Then Exit Sub
            Dim ItmSender As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            If ItmSender Is Nothing Then Exit Sub
            If ItmSender.Tag Is Nothing Then Exit Sub
            If Not (ItmSender.Tag.GetType Is GetType(QueryTableCell)) Then Exit Sub

            Dim qryTableCell As QueryTableCell = CType(ItmSender.Tag, QueryTableCell)

            Dim strCaption As String = ItmSender.Text

            ' Per MDX Order, BASC and BDESC sort the whole set ignoring the hierarchy, while ASC
            ' and DESC sort siblings within each parent. The Hierarchize caption sets an empty
            ' string, which selects the Hierarchize branch below.
            Select Case strCaption

                Case My.Resources.CubePlayerLocalization.MENU_ASCENDING

                    strOrder = "BASC"

                Case My.Resources.CubePlayerLocalization.MENU_ASCENDING_HIERARCHY

                    strOrder = "ASC"

                Case My.Resources.CubePlayerLocalization.MENU_DESCENDING

                    strOrder = "BDESC"

                Case My.Resources.CubePlayerLocalization.MENU_DESCENDING_HIERARCHY

                    strOrder = "DESC"

                Case My.Resources.CubePlayerLocalization.MENU_HIERARCHIZE

                    '2011.04.20 : p1-76
                    strOrder = ""
                    '2010.07.28 Layout►

            End Select

            Dim crowContextPropsCmd As String = ""
            Dim FrowMdxCmd As String = ""
            Dim CrowMdxCmd As String = ""
            Dim contextPropsCmd As String = ""

            If QueryTableResult.QueryAxisObjects.Count > 0 Then
                FrowMdxCmd = QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                contextPropsCmd &= QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
            End If

            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                CrowMdxCmd = QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                crowContextPropsCmd &= QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
            End If

            ' Both axes are required here too; otherwise nothing runs.
            If CrowMdxCmd <> "" AndAlso FrowMdxCmd <> "" Then

                If QueryTableResult.WithClause <> "" Then

                    mdxCmd &= "WITH|" & QueryTableResult.WithClause & "|"

                End If

                mdxCmd &= "SELECT|"
                If QueryTableResult.IsNonEmptyDefinedOnColumn Then

                    mdxCmd &= "NON EMPTY|"
                End If

                mdxCmd &= FrowMdxCmd & "|"

                '2010.07.27 Layout►

                '◄2010.07.27 Layout
                If contextPropsCmd <> "" Then

                    mdxCmd &= "DIMENSION PROPERTIES|"
                    mdxCmd &= contextPropsCmd & "|"
                End If

                mdxCmd &= "ON AXIS(0)|"
                mdxCmd &= ",|"

                '2011.05.06
                If QueryTableResult.IsNonEmptyDefinedOnRow Then

                    mdxCmd &= "NON EMPTY|"

                End If
                '◄2011.04.20 : p1-76
                If strOrder <> "" Then
                    '2011.04.20►

                    mdxCmd &= "Order|"

                    ' This produces Order(rows, tuple, direction), for example Order(rows,
                    ' ([Product].[Bikes],[Measures].[Sales]), BDESC), with the tuple built exactly
                    ' as in the worst-percent handler.
                    mdxCmd &= "(|"

                    mdxCmd &= CrowMdxCmd & "|"

                    mdxCmd &= ",|"

                    '2010.07.27 Layout►

                    '◄2010.07.27 Layout
                    Dim qryBlock As Object = qryTableCell.CellMembers
                    '2010.07.27 Layout►
                    Dim strTempCrows As String = ""

                    If qryBlock IsNot Nothing AndAlso qryBlock.GetType Is GetType(QueryTableParserMembers) Then

                        Dim qrams As QueryTableParserMembers = CType(qryBlock, QueryTableParserMembers)

                        If qrams.Count > 0 Then

                            For Each qram As QueryTableParserMember In qrams

                                If qram.TableAxisIndex = TableAxisIndexEnum.Columns Then

                                    If strTempCrows <> "" Then

                                        strTempCrows &= ","

                                    End If

                                    strTempCrows &= qram.UniqueName

                                End If

                            Next

                        End If

                    End If

                    If strTempCrows <> "" Then

                        strTempCrows &= ","

                    End If

                    strTempCrows &= qryTableCell.CellMeasure

                    mdxCmd &= "(" & strTempCrows & ")|"

                    mdxCmd &= ",|"
                    mdxCmd &= strOrder & "|"
                    mdxCmd &= ")|"
                Else
                    ' Hierarchize ignores the clicked cell entirely and only restores the rows to
                    ' their natural hierarchy order.
                    mdxCmd &= "Hierarchize|"

                    mdxCmd &= "(|"

                    mdxCmd &= CrowMdxCmd & "|"

                    mdxCmd &= ")|"

                End If
                ' Row properties are re-emitted after whichever wrapper was used.
                If crowContextPropsCmd <> "" Then

                    mdxCmd &= "DIMENSION PROPERTIES|"
                    mdxCmd &= crowContextPropsCmd & "|"

                End If

                mdxCmd &= "ON AXIS(1)|"
                mdxCmd &= "FROM|"
                mdxCmd &= QueryTableResult.CubeName & "|"

                If QueryTableResult.WhereClause <> "" Then

                    mdxCmd &= "WHERE|" & QueryTableResult.WhereClause
                End If

                ' As above, CELL PROPERTIES is appended only after this call.
                mdxCmd = CommonRoutines.OptimizeMdxCommand(mdxCmd)
                '2010.07.27 Layout►

            Else

                Exit Sub

            End If
            '◄2010.08.20 Layout Properties
            If mdxCmd <> "" Then

                If QueryTableResult.CellPropertiesClause <> "" Then

                    mdxCmd &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause

                End If

                If Not (mvarQueryInternalBase Is Nothing) Then

                    mvarQueryInternalBase = Nothing

                End If

                ' For Hierarchize strOrder is empty, so the FriendlyName holds just the menu text,
                ' a space and "(caption)". For BDESC it reads menu text, " BDESC(caption)".
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.Expand)
                With mvarQueryInternalBase

                    .ShortName = "Order"

                    .ItemUniqueName = "Order"

                    '2011.03.23
                    .FriendlyName = My.Resources.CubePlayerLocalization.MENU_ORDER & " " & strOrder & "(" & qryTableCell.CellMeasureCaption & ")"
                    '2011.03.23
                End With

                ' 2010.07.27 Layout
                Call ExecuteInternalQuery(mdxCmd, True)
                ' 2010.07.27 Layout►

            End If
            '2010.08.20 Layout Properties►
        End Sub

        Private Sub OnIsolateCellMaxFast(ByVal sender As Object, ByVal MyEvent As System.EventArgs)
            ' The operator string is passed with its surrounding spaces.
            Me.OnIsolateCellMinMaxFast(sender, MyEvent, " >= ")
        End Sub

        Private Sub OnIsolateCellMinFast(ByVal sender As Object, ByVal MyEvent As System.EventArgs)
            ' Same shared routine as the max handler, with the opposite comparison.
            Me.OnIsolateCellMinMaxFast(sender, MyEvent, " <= ")
        End Sub

#End Region

    End Class

End Namespace
