' Two context-menu handlers rebuild the current MDX query so that one axis keeps only the members
' whose value at the clicked cell's tuple is at least, or at most, that cell's original value. The
' rebuilt query is then run as an internal query. Each handler reads a QueryTableCell from the
' menu item's Tag and takes the axis sets, dimension properties, WITH, WHERE and cube name from
' QueryTableResult. It joins the query pieces with "|" and passes the joined text to
' OptimizeMdxCommand, then appends CELL PROPERTIES. Finally it replaces mvarQueryInternalBase with
' a new IsolateCell QueryHistory before calling ExecuteInternalQuery. The two handlers differ only
' in the comparison operator and the display label.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Controls.MSOlap80.InteropAdomd
  Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource

#Region " Properties "

#End Region

#Region " Reset Properties "

#End Region

#Region " Events "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Handles the "isolate at or above" menu command. It returns without doing anything unless the
    ''' sender is a ToolStripMenuItem whose Tag holds a QueryTableCell. The query it builds keeps
    ''' every member whose value is greater than or equal to the clicked cell's value.
    ''' </summary>
    Private Sub OnIsolateCellMax(ByVal sender As System.Object, ByVal MyEvent As System.EventArgs)
      Dim MyQuery As String = ""

      If sender Is Nothing Then Exit Sub
      ' The check uses GetType Is, so it needs the exact type: a class derived from
      ' ToolStripMenuItem fails here and the handler exits.
      If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub

      Dim MyMenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)

      If MyMenuItem Is Nothing Then Exit Sub
      If MyMenuItem.Tag Is Nothing Then Exit Sub

      If Not MyMenuItem.Tag.GetType Is GetType(QueryTableCell) Then Exit Sub

      ' The wait cursor wraps only the cast and is reset straight away, so it is not shown while
      ' the query is built or run.
      Me.Cursor = Cursors.WaitCursor
      Dim MyCell As QueryTableCell = CType(MyMenuItem.Tag, QueryTableCell)
      Me.Cursor = Cursors.Default

      Dim ColumnAckSet As String = ""
      Dim RowAckSet As String = ""

      Dim ColumnAckDimensionPropertySet As String = ""
      Dim RowAckDimensionPropertySet As String = ""

      'Columns
      If QueryTableResult.QueryAxisObjects.Count > 0 Then
        ' Axis 0's set and its dimension properties are stored in the Row* variables. Both
        ' branches emit them ON AXIS(0).
        RowAckSet = QueryTableResult.QueryAxisObjects.Item(0).NoDimensionPropertiesString
        RowAckDimensionPropertySet = RowAckDimensionPropertySet & QueryTableResult.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
      End If

      'Rows
      If QueryTableResult.QueryAxisObjects.Count > 1 Then
        ' Axis 1's set goes into the Column* variables. This is the set wrapped in Filter when two
        ' axes exist.
        ColumnAckSet = QueryTableResult.QueryAxisObjects.Item(1).NoDimensionPropertiesString
        ColumnAckDimensionPropertySet = ColumnAckDimensionPropertySet & QueryTableResult.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
      End If

      ' With two axes, axis 0 is copied unchanged and axis 1 is filtered. With only axis 0, that
      ' axis itself is filtered. With no axis, MyQuery stays empty and nothing is executed.
      If ColumnAckSet <> "" AndAlso RowAckSet <> "" Then

        If QueryTableResult.WithClause <> "" Then
          ' Every piece ends with "|" as a separator. The whole pipe-delimited string is handed to
          ' OptimizeMdxCommand once it is complete.
          MyQuery = MyQuery & "WITH|" & QueryTableResult.WithClause & "|"
        End If

        MyQuery = MyQuery & "SELECT|"
        If QueryTableResult.IsNonEmptyDefinedOnColumn Then MyQuery = MyQuery & "NON EMPTY|"
        MyQuery = MyQuery & RowAckSet & "|"
        If RowAckDimensionPropertySet <> "" Then
          MyQuery = MyQuery & "DIMENSION PROPERTIES|"
          MyQuery = MyQuery & RowAckDimensionPropertySet & "|"
        End If
        MyQuery = MyQuery & "ON AXIS(0)|"
        MyQuery = MyQuery & ",|"
        If QueryTableResult.IsNonEmptyDefinedOnRow Then MyQuery = MyQuery & "NON EMPTY|"
        MyQuery = MyQuery & "Filter|"
        MyQuery = MyQuery & "(|"
        MyQuery = MyQuery & ColumnAckSet & "|"
        MyQuery = MyQuery & ",|"

        ' CellMembers is read as Object and used only when it is exactly a
        ' QueryTableParserMembers. Otherwise the tuple holds just the measure.
        Dim UN As Object = MyCell.CellMembers
        Dim MyPars As String = ""

        If Not UN Is Nothing AndAlso UN.GetType Is GetType(QueryTableParserMembers) Then

          Dim Mem As QueryTableParserMembers = UN

          If Mem.Count > 0 Then
            ' Only members on table axis 0 are collected, comma-separated in collection order. For
            ' example, members A (axis 0), B (axis 1) and C (axis 0) give "A,C".
            For Each MyMem As QueryTableParserMember In Mem
              If MyMem.TableAxisIndex = 0 Then
                If Not MyPars = "" Then MyPars = MyPars & ","
                MyPars = MyPars & MyMem.UniqueName
              End If
            Next
          End If
        End If

        If Not MyPars = "" Then MyPars = MyPars & ","
        ' The measure is always appended last. With no axis-0 members the tuple is just "(M)";
        ' with the example above it is "(A,C,M)".
        MyPars = MyPars & MyCell.CellMeasure

        ' For example, if ValueOriginal is 1250, this emits "(A,C,M) >= " followed by
        ' GetStringFromDouble1(1250). Each filtered member is tested against that threshold. The
        ' clicked cell's own member equals it and so stays in the result. The raw value is used
        ' here, while the formatted value appears only in the display label.
        MyQuery = MyQuery & "(" & MyPars & ") >= " & QueryTableResult.GetStringFromDouble1(MyCell.ValueOriginal) & "|"

        ' This closes the Filter parenthesis. Axis 1's dimension properties follow the Filter, not
        ' the inner set.
        MyQuery = MyQuery & ")|"
        If ColumnAckDimensionPropertySet <> "" Then
          MyQuery = MyQuery & "DIMENSION PROPERTIES|"
          MyQuery = MyQuery & ColumnAckDimensionPropertySet & "|"
        End If
        MyQuery = MyQuery & "ON AXIS(1)|"
        MyQuery = MyQuery & "FROM|"
        MyQuery = MyQuery & QueryTableResult.CubeName & "|"
        ' WHERE is the final clause, so no trailing separator is added after it.
        If Not QueryTableResult.WhereClause = "" Then MyQuery = MyQuery & "WHERE|" & QueryTableResult.WhereClause
        MyQuery = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(MyQuery)

      ElseIf RowAckSet <> "" Then

        ' Single-axis branch: axis 0 becomes the filtered set, and no AXIS(1) is emitted.
        If QueryTableResult.WithClause <> "" Then
          MyQuery = MyQuery & "WITH|" & QueryTableResult.WithClause & "|"
        End If

        MyQuery = MyQuery & "SELECT|"
        If QueryTableResult.IsNonEmptyDefinedOnColumn Then MyQuery = MyQuery & "NON EMPTY|"
        MyQuery = MyQuery & "Filter|"
        MyQuery = MyQuery & "(|"
        MyQuery = MyQuery & RowAckSet & "|"
        MyQuery = MyQuery & ",|"

        Dim UN As Object = MyCell.CellMembers
        Dim MyPars As String = ""

        If Not UN Is Nothing AndAlso UN.GetType Is GetType(QueryTableParserMembers) Then

          Dim Mem As QueryTableParserMembers = UN

          If Mem.Count > 0 Then
            For Each MyMem As QueryTableParserMember In Mem
              ' In this branch the tuple takes the cell's members whose TableAxisIndex is 1, not
              ' 0.
              If MyMem.TableAxisIndex = 1 Then
                If Not MyPars = "" Then MyPars = MyPars & ","
                MyPars = MyPars & MyMem.UniqueName
              End If
            Next
          End If
        End If

        If Not MyPars = "" Then MyPars = MyPars & ","
        MyPars = MyPars & MyCell.CellMeasure

        ' Same threshold comparison as the two-axis branch, now filtering the axis-0 set.
        MyQuery = MyQuery & "(" & MyPars & ") >= " & QueryTableResult.GetStringFromDouble1(MyCell.ValueOriginal) & "|"

        MyQuery = MyQuery & ")|"
        If RowAckDimensionPropertySet <> "" Then
          MyQuery = MyQuery & "DIMENSION PROPERTIES|"
          MyQuery = MyQuery & RowAckDimensionPropertySet & "|"
        End If
        MyQuery = MyQuery & "ON AXIS(0)|"
        MyQuery = MyQuery & "FROM|"
        MyQuery = MyQuery & QueryTableResult.CubeName & "|"
        ' The query ends with WHERE when it exists, or with the cube name otherwise.
        If Not QueryTableResult.WhereClause = "" Then MyQuery = MyQuery & "WHERE|" & QueryTableResult.WhereClause
        MyQuery = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(MyQuery)
      End If

      ' MyQuery is empty only when axis 0 had no set, and in that case no history entry is
      ' created.
      If MyQuery <> "" Then

        If QueryTableResult.CellPropertiesClause <> "" Then
          ' CELL PROPERTIES is appended after OptimizeMdxCommand has run. It is joined with line
          ' breaks rather than "|", so it never passes through that routine.
          MyQuery = MyQuery & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause
        End If

        ' Any previous internal base entry is dropped. A fresh QueryHistory tied to the history
        ' list's parent and tagged IsolateCell replaces it for the query about to run.
        If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.IsolateCell)

        '**************
        mvarQueryInternalBase.ShortName = "Cell"
        mvarQueryInternalBase.ItemUniqueName = "Cell"
        ' The label combines the localized isolate caption with the operator and the formatted
        ' original value. For example, if FormattedValueOriginal is "1,250", the label ends in
        ' "(>=1,250)".
        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_ISOLATE & "(>=" & MyCell.FormattedValueOriginal & ")"
        '**************

        ExecuteInternalQuery(MyQuery, False)

      End If
    End Sub

    ''' <summary>
    ''' Handles the "isolate at or below" menu command. It repeats OnIsolateCellMax step by step,
    ''' except that it compares with &lt;= and labels the history entry "(&lt;=value)".
    ''' </summary>
    Private Sub OnIsolateCellMin(ByVal sender As System.Object, ByVal MyEvent As System.EventArgs)
      Dim MyQuery As String = ""

      If sender Is Nothing Then Exit Sub
      If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub

      Dim MyMenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)

      If MyMenuItem Is Nothing Then Exit Sub
      If MyMenuItem.Tag Is Nothing Then Exit Sub

      If Not MyMenuItem.Tag.GetType Is GetType(QueryTableCell) Then Exit Sub

      Me.Cursor = Cursors.WaitCursor
      Dim MyCell As QueryTableCell = CType(MyMenuItem.Tag, QueryTableCell)
      Me.Cursor = Cursors.Default

      Dim ColumnAckSet As String = ""
      Dim RowAckSet As String = ""

      Dim ColumnAckDimensionPropertySet As String = ""
      Dim RowAckDimensionPropertySet As String = ""

      'Columns
      If QueryTableResult.QueryAxisObjects.Count > 0 Then
        ' As in the Max handler, axis 0 fills the Row* variables and ends up ON AXIS(0).
        RowAckSet = QueryTableResult.QueryAxisObjects.Item(0).NoDimensionPropertiesString
        RowAckDimensionPropertySet = RowAckDimensionPropertySet & QueryTableResult.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
      End If

      'Rows
      If QueryTableResult.QueryAxisObjects.Count > 1 Then
        ColumnAckSet = QueryTableResult.QueryAxisObjects.Item(1).NoDimensionPropertiesString
        ColumnAckDimensionPropertySet = ColumnAckDimensionPropertySet & QueryTableResult.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
      End If

      ' The branches are the same as in the Max handler: with two axes axis 1 is filtered, with
      ' one axis axis 0 is filtered, and with none no query is built.
      If ColumnAckSet <> "" AndAlso RowAckSet <> "" Then

        If QueryTableResult.WithClause <> "" Then
          MyQuery = MyQuery & "WITH|" & QueryTableResult.WithClause & "|"
        End If

        MyQuery = MyQuery & "SELECT|"
        If QueryTableResult.IsNonEmptyDefinedOnColumn Then MyQuery = MyQuery & "NON EMPTY|"
        MyQuery = MyQuery & RowAckSet & "|"
        If RowAckDimensionPropertySet <> "" Then
          MyQuery = MyQuery & "DIMENSION PROPERTIES|"
          MyQuery = MyQuery & RowAckDimensionPropertySet & "|"
        End If
        MyQuery = MyQuery & "ON AXIS(0)|"
        MyQuery = MyQuery & ",|"
        If QueryTableResult.IsNonEmptyDefinedOnRow Then MyQuery = MyQuery & "NON EMPTY|"
        MyQuery = MyQuery & "Filter|"
        MyQuery = MyQuery & "(|"
        MyQuery = MyQuery & ColumnAckSet & "|"
        MyQuery = MyQuery & ",|"

        Dim UN As Object = MyCell.CellMembers
        Dim MyPars As String = ""

        If Not UN Is Nothing AndAlso UN.GetType Is GetType(QueryTableParserMembers) Then

          Dim Mem As QueryTableParserMembers = UN

          If Mem.Count > 0 Then
            For Each MyMem As QueryTableParserMember In Mem
              ' Only axis-0 members of the clicked cell join the tuple, followed by the measure.
              If MyMem.TableAxisIndex = 0 Then
                If Not MyPars = "" Then MyPars = MyPars & ","
                MyPars = MyPars & MyMem.UniqueName
              End If
            Next
          End If
        End If

        If Not MyPars = "" Then MyPars = MyPars & ","
        MyPars = MyPars & MyCell.CellMeasure

        ' The comparison is reversed, so members whose tuple value is less than or equal to the
        ' clicked cell's value remain. The clicked cell's own member is kept because it is equal.
        MyQuery = MyQuery & "(" & MyPars & ") <= " & QueryTableResult.GetStringFromDouble1(MyCell.ValueOriginal) & "|"

        MyQuery = MyQuery & ")|"
        If ColumnAckDimensionPropertySet <> "" Then
          MyQuery = MyQuery & "DIMENSION PROPERTIES|"
          MyQuery = MyQuery & ColumnAckDimensionPropertySet & "|"
        End If
        MyQuery = MyQuery & "ON AXIS(1)|"
        MyQuery = MyQuery & "FROM|"
        MyQuery = MyQuery & QueryTableResult.CubeName & "|"
        If Not QueryTableResult.WhereClause = "" Then MyQuery = MyQuery & "WHERE|" & QueryTableResult.WhereClause
        MyQuery = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(MyQuery)

      ElseIf RowAckSet <> "" Then

        If QueryTableResult.WithClause <> "" Then
          MyQuery = MyQuery & "WITH|" & QueryTableResult.WithClause & "|"
        End If

        MyQuery = MyQuery & "SELECT|"
        If QueryTableResult.IsNonEmptyDefinedOnColumn Then MyQuery = MyQuery & "NON EMPTY|"
        MyQuery = MyQuery & "Filter|"
        MyQuery = MyQuery & "(|"
        MyQuery = MyQuery & RowAckSet & "|"
        MyQuery = MyQuery & ",|"

        Dim UN As Object = MyCell.CellMembers
        Dim MyPars As String = ""

        If Not UN Is Nothing AndAlso UN.GetType Is GetType(QueryTableParserMembers) Then

          Dim Mem As QueryTableParserMembers = UN

          If Mem.Count > 0 Then
            For Each MyMem As QueryTableParserMember In Mem
              ' As in the Max handler's single-axis branch, the members on table axis 1 are used
              ' here.
              If MyMem.TableAxisIndex = 1 Then
                If Not MyPars = "" Then MyPars = MyPars & ","
                MyPars = MyPars & MyMem.UniqueName
              End If
            Next
          End If
        End If

        If Not MyPars = "" Then MyPars = MyPars & ","
        MyPars = MyPars & MyCell.CellMeasure

        ' Same <= threshold, applied to the axis-0 set when only that axis exists.
        MyQuery = MyQuery & "(" & MyPars & ") <= " & QueryTableResult.GetStringFromDouble1(MyCell.ValueOriginal) & "|"

        MyQuery = MyQuery & ")|"
        If RowAckDimensionPropertySet <> "" Then
          MyQuery = MyQuery & "DIMENSION PROPERTIES|"
          MyQuery = MyQuery & RowAckDimensionPropertySet & "|"
        End If
        MyQuery = MyQuery & "ON AXIS(0)|"
        MyQuery = MyQuery & "FROM|"
        MyQuery = MyQuery & QueryTableResult.CubeName & "|"
        If Not QueryTableResult.WhereClause = "" Then MyQuery = MyQuery & "WHERE|" & QueryTableResult.WhereClause
        MyQuery = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(MyQuery)
      End If

      If MyQuery <> "" Then

        If QueryTableResult.CellPropertiesClause <> "" Then
          ' Appended after OptimizeMdxCommand, exactly as in the Max handler.
          MyQuery = MyQuery & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause
        End If

        If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
        ' Replaces the stored internal base entry with a new IsolateCell history item before
        ' execution.
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.IsolateCell)

        '**************
        mvarQueryInternalBase.ShortName = "Cell"
        mvarQueryInternalBase.ItemUniqueName = "Cell"
        ' The label shows "(<=" plus the formatted original value, which distinguishes this entry
        ' from the Max variant in the history.
        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_ISOLATE & "(<=" & MyCell.FormattedValueOriginal & ")"
        '**************

        ExecuteInternalQuery(MyQuery, False)

      End If
    End Sub

#End Region

  End Class
End Namespace
