' Handles a context-menu request to drill up over a set of members, then runs the resulting MDX.
' The menu item's Tag holds either parser members or ADOMD cell members. The user checks members
' in a selection dialog, and each item becomes an axis expression: checked members go to their
' parent or to their whole hierarchy, and unchecked ones keep their hierarchy extract. Those
' expressions, plus the measures extract, are turned into new MDX by the query table result, with
' an optional sum/average pass, then LetsExecute applies measure exception rules before execution.
' The helper functions keep the prefix-keyed TableOperationsList that this flow and the
' sum/average pass depend on.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements QueryContext.IQueryGridSyle

#Region "REGION TABLE OPERATIONS Declarations"
    'Table Operations STRING Declarations
#End Region

#Region " Private Sub's & Functions "

    ''' <summary>
    ''' Reads the menu item that raised the event and rebuilds the query. The new query replaces the
    ''' checked members with their parents on the axes they belong to. If the sender is not exactly
    ''' a ToolStripMenuItem, has no Tag, or the Tag is of another type, or if the dialog is
    ''' cancelled, no MDX is built and LetsExecute does nothing.
    ''' </summary>
    Protected Overrides Sub DrillUpSetMoreOptions(ByVal sender As Object, ByVal e As EventArgs)

        ' Holds the axis expression for the list item being processed; it is reset for each item
        ' so that an item matching no axis adds nothing.
        Dim myOp1 As String = ""

        ' These two lists collect the axis expressions later passed to GetInsertDimensionMdx, one
        ' list per axis, in the order of the dialog's items.
        Dim _pRowAxisOLAP As New GarroTix.Strings.CPStrings
        Dim _pColumnAxisOLAP As New GarroTix.Strings.CPStrings

        If sender IsNot Nothing Then
            ' The comparison is on the exact runtime type, so a subclass of ToolStripMenuItem is
            ' also rejected.
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub

            Dim mm As System.Windows.Forms.ToolStripMenuItem
            mm = CType(sender, System.Windows.Forms.ToolStripMenuItem)

            If mm Is Nothing OrElse mm.Tag Is Nothing Then Exit Sub

            ' Each invocation starts a fresh history entry marked as a multi-member drill up; its
            ' names are filled in below from the checked members.
            If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing

            mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.DrillUpSetMoreOps)

            Dim MyNewCalculatedColumns As String

            Dim mdxQry As String
            Dim MyQtr As QueryContext.QueryTableResult
            Dim myQueryMeasure As QueryContext.QueryMeasure
            ' Had a problem when changing the CPRow/ColumnQueryHierarchies 
            ' Made a workaround here, generating a new mdx based on current table operations
            MyNewCalculatedColumns = ""
            ' When table operations exist and a base MDX was saved earlier, the query is rebuilt
            ' from that saved MDX, so the new drill starts from the query without the sum/average
            ' additions.
            If Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso _
                    Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                mdxQry = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                ' The rebuilt result reuses the current cube and row/column hierarchies but is
                ' built from the saved MDX, so its axis objects describe that query.
                MyQtr = New QueryContext.QueryTableResult(Me.QueryTableResult.SelectedCube, mdxQry, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
                MyQtr.DisplayMode = Me.QueryTableResult.DisplayMode
                MyQtr.TableOperationsList = Me.QueryTableResult.TableOperationsList

                Try
                    ' Measures whose captions contain the sum or average marker strings are left
                    ' out, so calculated totals are not carried into the rebuilt query. Any
                    ' exception while copying is swallowed, and the rebuild goes on with the
                    ' measures copied so far.
                    For Each myQueryMeasure In QueryTableResult.QueryMeasures
                        If myQueryMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse _
                            myQueryMeasure.MeasureCaption.Contains(AVG_STRING) Then
                            ' do nothing 
                        Else
                            MyQtr.QueryMeasures.Add(myQueryMeasure)
                        End If
                    Next
                Catch ex As Exception
                End Try
            Else
                ' With no table operations or no saved base MDX, the current result is used
                ' directly to build the new query.
                MyQtr = Me.QueryTableResult
            End If

            ' Select Case True runs the first branch whose type test holds; a Tag of any other
            ' type matches none, and MyNewCalculatedColumns stays empty.
            Select Case True

                ' Branch for parser members, whose axis and hierarchy names are read from
                ' properties of the member itself.
                Case GetType(QueryContext.QueryTableParserMembers) Is mm.Tag.GetType
                    Dim mypms As QueryContext.QueryTableParserMembers = mm.Tag
                    Dim MyDialogMultipleDrillSelect As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMultipleDrillSelect = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMultipleDrillSelect()

                    MyDialogMultipleDrillSelect.ListViewControl.SmallImageList = ImageList16Olap
                    MyDialogMultipleDrillSelect.ImageList16 = ImageList16
                    MyDialogMultipleDrillSelect.ImageList16Olap = ImageList16Olap
                    MyDialogMultipleDrillSelect.SetButtonIcons()

                    ' Each member becomes one list item that keeps the member in its Tag, so the
                    ' loops after the dialog can read it back.
                    For Each mn As QueryContext.QueryTableParserMember In mypms
                        Dim mylvi As New Windows.Forms.ListViewItem
                        mylvi.Text = mn.LevelCaption
                        mylvi.ImageIndex = 69
                        mylvi.Tag = mn
                        MyDialogMultipleDrillSelect.AddItem(mylvi)
                    Next

                    MyDialogMultipleDrillSelect.ShowDialog(Me)

                    If MyDialogMultipleDrillSelect.DialogOk Then

                        ' First pass: it only records which axes have at least one checked member.
                        ' The second pass uses these flags to skip every item on an axis the user
                        ' did not touch.
                        Dim columnSet As Boolean
                        Dim RowSet As Boolean
                        columnSet = False
                        RowSet = False

                        For Each myitem As System.Windows.Forms.ListViewItem In MyDialogMultipleDrillSelect.ListViewControl.Items
                            If myitem.Checked Then
                                Dim myp As QueryContext.QueryTableParserMember = myitem.Tag
                                Select Case myp.TableAxisIndex
                                    Case QueryContext.TableAxisIndexEnum.RowAxis
                                        RowSet = True
                                    Case QueryContext.TableAxisIndexEnum.ColumnAxis
                                        columnSet = True
                                End Select
                            End If
                        Next

                        ' Second pass: it builds one expression per item, whether the item is
                        ' checked or not, so the new axis keeps the hierarchies that were not
                        ' selected next to the drilled ones.
                        For Each myitem As System.Windows.Forms.ListViewItem In MyDialogMultipleDrillSelect.ListViewControl.Items

                            Dim myp As QueryContext.QueryTableParserMember = Nothing
                            myOp1 = ""

                            If myitem.Checked Then

                                myp = myitem.Tag


                                ' ShortName and ItemUniqueName grow as comma lists of the checked
                                ' members. For example, checking captions A then B gives ShortName
                                ' "A,B" and FriendlyName "DD Set more ( A,B )".
                                If mvarQueryInternalBase.ShortName = "" Then
                                    mvarQueryInternalBase.ShortName = myp.Caption
                                Else
                                    mvarQueryInternalBase.ShortName += "," & myp.Caption
                                End If

                                If mvarQueryInternalBase.ItemUniqueName = "" Then
                                    mvarQueryInternalBase.ItemUniqueName = myp.UniqueName
                                Else
                                    mvarQueryInternalBase.ItemUniqueName += "," & myp.UniqueName
                                End If

                                mvarQueryInternalBase.FriendlyName = "DD Set more ( " & mvarQueryInternalBase.ShortName & " )"

                                ' A member below the top level is replaced by its parent through
                                ' MDX ".Parent". For example, the unique name [Product].[Bikes]
                                ' becomes "[Product].[Bikes].Parent".
                                If myp.LevelDepth > 0 Then
                                    myOp1 = myp.UniqueName & ".Parent"
                                Else
                                    ' A top-level member has no parent, so the whole hierarchy's
                                    ' extract on its axis is used instead.
                                    Select Case myp.TableAxisIndex
                                        Case QueryContext.TableAxisIndexEnum.RowAxis
                                            myOp1 = MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.RowAxis).GetExtractString(myp.HierarchyUniqueName)
                                        Case QueryContext.TableAxisIndexEnum.ColumnAxis
                                            myOp1 = MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ColumnAxis).GetExtractString(myp.HierarchyUniqueName)
                                    End Select
                                End If


                            Else

                                ' An unchecked item keeps its hierarchy's extract from the axis it
                                ' sits on, so that hierarchy is not drilled.
                                myp = myitem.Tag
                                Select Case myp.TableAxisIndex
                                    Case QueryContext.TableAxisIndexEnum.RowAxis

                                        myOp1 = MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.RowAxis).GetExtractString(myp.HierarchyUniqueName)
                                    Case QueryContext.TableAxisIndexEnum.ColumnAxis

                                        myOp1 = MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ColumnAxis).GetExtractString(myp.HierarchyUniqueName)
                                End Select


                            End If

                            ' An expression is added only when its axis has some checked member.
                            ' If only row members were checked, for example, the column items are
                            ' dropped here, and only the row axis is rebuilt below.
                            If myOp1 <> "" Then

                                If RowSet Then
                                    If myp.TableAxisIndex = QueryContext.TableAxisIndexEnum.RowAxis Then
                                        _pRowAxisOLAP.Add(myOp1)
                                    End If
                                End If

                                If columnSet Then
                                    If myp.TableAxisIndex = QueryContext.TableAxisIndexEnum.ColumnAxis Then
                                        _pColumnAxisOLAP.Add(myOp1)
                                    End If
                                End If

                            End If

                        Next

                        ' When both axes changed, the measures extract is added to whichever axis
                        ' holds the measures, using the cube's first measure dimension. This
                        ' happens only when the query names measures.
                        If _pRowAxisOLAP.Count > 0 AndAlso _pColumnAxisOLAP.Count > 0 Then

                            If Not MyQtr.MeasureNotSpecified Then
                                Select Case MyQtr.MeasuresAxisPosition
                                    Case QueryContext.TableAxisIndexEnum.RowAxis
                                        If mvarCurrentCube.MeasureDimensions IsNot Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _pRowAxisOLAP.Add(MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.RowAxis).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                    Case QueryContext.TableAxisIndexEnum.ColumnAxis
                                        If mvarCurrentCube.MeasureDimensions IsNot Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _pColumnAxisOLAP.Add(MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ColumnAxis).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                End Select
                            End If
                            MyNewCalculatedColumns = MyQtr.GetInsertDimensionMdx(_pRowAxisOLAP, _pColumnAxisOLAP)

                        ElseIf _pRowAxisOLAP.Count > 0 Then

                            ' Only the row axis changed, so the measures are added only if they
                            ' sit on rows; otherwise the column axis and its measures are left as
                            ' they are.
                            If Not MyQtr.MeasureNotSpecified _
                                AndAlso MyQtr.MeasuresAxisPosition = QueryContext.TableAxisIndexEnum.RowAxis _
                                AndAlso mvarCurrentCube.MeasureDimensions IsNot Nothing _
                                AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then
                                _pRowAxisOLAP.Add(MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.RowAxis).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                            End If
                            ' The single-axis overload is told which axis the expressions replace.
                            MyNewCalculatedColumns = MyQtr.GetInsertDimensionMdx(_pRowAxisOLAP, QueryContext.TableAxisIndexEnum.RowAxis)

                        ElseIf _pColumnAxisOLAP.Count > 0 Then

                            ' Same rule as for rows: the measures are added only if they are on
                            ' the column axis.
                            If Not MyQtr.MeasureNotSpecified _
                                AndAlso MyQtr.MeasuresAxisPosition = QueryContext.TableAxisIndexEnum.ColumnAxis _
                                AndAlso mvarCurrentCube.MeasureDimensions IsNot Nothing _
                                AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then
                                _pColumnAxisOLAP.Add(MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ColumnAxis).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                            End If
                            MyNewCalculatedColumns = MyQtr.GetInsertDimensionMdx(_pColumnAxisOLAP, QueryContext.TableAxisIndexEnum.ColumnAxis)

                        End If


                    End If 'End result of dialog

                    ' The dialog is closed and disposed whether or not the user confirmed.
                    MyDialogMultipleDrillSelect.Close()
                    MyDialogMultipleDrillSelect.Dispose()
                    MyDialogMultipleDrillSelect = Nothing


                ' Branch for ADOMD Member objects. It follows the parser-member flow, but finds
                ' each member's axis with GetTableAxisIndex and its hierarchy with the cube's
                ' GetParentHeirarchyUniqueName.
                Case GetType(QueryContext.QueryAdomdCellMembers) Is mm.Tag.GetType
                    Dim mypms As QueryContext.QueryAdomdCellMembers = mm.Tag
                    Dim MyDialogMultipleDrillSelect As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMultipleDrillSelect = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMultipleDrillSelect()

                    MyDialogMultipleDrillSelect.ListViewControl.SmallImageList = ImageList16Olap
                    MyDialogMultipleDrillSelect.ImageList16 = ImageList16
                    MyDialogMultipleDrillSelect.ImageList16Olap = ImageList16Olap
                    MyDialogMultipleDrillSelect.SetButtonIcons()

                    ' List items take the member Caption here rather than the level caption used
                    ' in the parser branch.
                    For Each mn As Member In mypms
                        Dim mylvi As New Windows.Forms.ListViewItem
                        mylvi.Text = mn.Caption
                        mylvi.ImageIndex = 69
                        mylvi.Tag = mn
                        MyDialogMultipleDrillSelect.AddItem(mylvi)
                    Next

                    MyDialogMultipleDrillSelect.ShowDialog(Me)

                    If MyDialogMultipleDrillSelect.DialogOk Then

                        Dim ColumnSet As Boolean = False
                        Dim RowSet As Boolean = False

                        ' The same first pass as above records which axes have a checked member,
                        ' this time deciding the axis through GetTableAxisIndex.
                        For Each myitem As System.Windows.Forms.ListViewItem In MyDialogMultipleDrillSelect.ListViewControl.Items
                            If myitem.Checked Then
                                Dim myp As Member = myitem.Tag
                                Select Case GetTableAxisIndex(myp)
                                    Case QueryContext.TableAxisIndexEnum.RowAxis
                                        RowSet = True
                                    Case QueryContext.TableAxisIndexEnum.ColumnAxis
                                        ColumnSet = True
                                End Select
                            End If
                        Next

                        ' The same second pass as above builds one expression per item, checked or
                        ' not.
                        For Each myitem As System.Windows.Forms.ListViewItem In MyDialogMultipleDrillSelect.ListViewControl.Items

                            Dim myp As Member = Nothing
                            myOp1 = ""

                            If myitem.Checked Then

                                myp = myitem.Tag


                                If mvarQueryInternalBase.ShortName = "" Then
                                    mvarQueryInternalBase.ShortName = myp.Caption
                                Else
                                    mvarQueryInternalBase.ShortName += "," & myp.Caption
                                End If

                                If mvarQueryInternalBase.ItemUniqueName = "" Then
                                    mvarQueryInternalBase.ItemUniqueName = myp.UniqueName
                                Else
                                    mvarQueryInternalBase.ItemUniqueName += "," & myp.UniqueName
                                End If

                                mvarQueryInternalBase.FriendlyName = "DD Set more ( " & mvarQueryInternalBase.ShortName & " )"

                                ' The same parent rule: below the top level the member is replaced
                                ' by its parent, and at the top level by its hierarchy's extract.
                                If myp.LevelDepth > 0 Then
                                    myOp1 = myp.UniqueName & ".Parent"
                                Else
                                    Select Case GetTableAxisIndex(myp)
                                        Case QueryContext.TableAxisIndexEnum.RowAxis
                                            myOp1 = MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.RowAxis).GetExtractString(mvarCurrentCube.GetParentHeirarchyUniqueName(myp))
                                        Case QueryContext.TableAxisIndexEnum.ColumnAxis
                                            myOp1 = MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ColumnAxis).GetExtractString(mvarCurrentCube.GetParentHeirarchyUniqueName(myp))
                                    End Select
                                End If


                            Else

                                ' Unchecked members keep the extract of their own hierarchy on
                                ' their axis.
                                myp = myitem.Tag
                                Select Case GetTableAxisIndex(myp)
                                    Case QueryContext.TableAxisIndexEnum.RowAxis

                                        myOp1 = MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.RowAxis).GetExtractString(mvarCurrentCube.GetParentHeirarchyUniqueName(myp))
                                    Case QueryContext.TableAxisIndexEnum.ColumnAxis

                                        myOp1 = MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ColumnAxis).GetExtractString(mvarCurrentCube.GetParentHeirarchyUniqueName(myp))
                                End Select


                            End If

                            ' As above, only items on an axis with a checked member contribute an
                            ' expression.
                            If myOp1 <> "" Then

                                If RowSet Then
                                    If GetTableAxisIndex(myp) = QueryContext.TableAxisIndexEnum.RowAxis Then
                                        _pRowAxisOLAP.Add(myOp1)
                                    End If
                                End If

                                If ColumnSet Then
                                    If GetTableAxisIndex(myp) = QueryContext.TableAxisIndexEnum.ColumnAxis Then
                                        _pColumnAxisOLAP.Add(myOp1)
                                    End If
                                End If

                            End If

                        Next

                        ' As above, the measures extract goes to the axis that holds the measures,
                        ' and only when measures are named.
                        If _pRowAxisOLAP.Count > 0 AndAlso _pColumnAxisOLAP.Count > 0 Then

                            If Not MyQtr.MeasureNotSpecified Then
                                Select Case MyQtr.MeasuresAxisPosition
                                    Case QueryContext.TableAxisIndexEnum.RowAxis
                                        If mvarCurrentCube.MeasureDimensions IsNot Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _pRowAxisOLAP.Add(MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.RowAxis).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                    Case QueryContext.TableAxisIndexEnum.ColumnAxis
                                        If mvarCurrentCube.MeasureDimensions IsNot Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _pColumnAxisOLAP.Add(MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ColumnAxis).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                End Select
                            End If
                            MyNewCalculatedColumns = MyQtr.GetInsertDimensionMdx(_pRowAxisOLAP, _pColumnAxisOLAP)

                        ElseIf _pRowAxisOLAP.Count > 0 Then

                            ' The If here is a one-line statement continued across lines, so only
                            ' the Add depends on the conditions.
                            If Not MyQtr.MeasureNotSpecified _
                                AndAlso MyQtr.MeasuresAxisPosition = QueryContext.TableAxisIndexEnum.RowAxis _
                                AndAlso mvarCurrentCube.MeasureDimensions IsNot Nothing _
                                AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _
                                _pRowAxisOLAP.Add(MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.RowAxis).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))

                            MyNewCalculatedColumns = MyQtr.GetInsertDimensionMdx(_pRowAxisOLAP, QueryContext.TableAxisIndexEnum.RowAxis)

                        ElseIf _pColumnAxisOLAP.Count > 0 Then

                            If Not MyQtr.MeasureNotSpecified _
                                AndAlso MyQtr.MeasuresAxisPosition = QueryContext.TableAxisIndexEnum.ColumnAxis _
                                AndAlso mvarCurrentCube.MeasureDimensions IsNot Nothing _
                                AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _
                                _pColumnAxisOLAP.Add(MyQtr.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ColumnAxis).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))

                            MyNewCalculatedColumns = MyQtr.GetInsertDimensionMdx(_pColumnAxisOLAP, QueryContext.TableAxisIndexEnum.ColumnAxis)

                        End If


                    End If 'End result of dialog

                    ' Released in all cases, whether confirmed or cancelled.
                    MyDialogMultipleDrillSelect.Close()
                    MyDialogMultipleDrillSelect.Dispose()
                    MyDialogMultipleDrillSelect = Nothing

            End Select
            ' The CELL PROPERTIES clause of the source query is appended after a blank line, so
            ' the new query asks for the same cell properties. It is added only when MDX was
            ' built.
            If Not String.IsNullOrEmpty(MyNewCalculatedColumns) Then
                If MyQtr.CellPropertiesClause <> "" Then
                    MyNewCalculatedColumns += vbNewLine + vbNewLine + "CELL PROPERTIES" + vbNewLine & MyQtr.CellPropertiesClause
                End If
            End If

            ' Under the sum/average mode, the new MDX is saved as the base MDX before the
            ' sum/average calculations are added. The next drill then rebuilds from it at the top
            ' of this method, without the added totals.
            If TestingMod_SumAndAverage Then
                If MyQtr.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(MyNewCalculatedColumns) Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", MyNewCalculatedColumns)
                    TableOperationsBaseMDX = MyNewCalculatedColumns
                    MyNewCalculatedColumns = AdditionalRowsAndColumnsCalculation(sender, e, MyQtr, MyNewCalculatedColumns)
                End If
            End If
            ' An empty string here, from a cancel, a tag of another type or no checked members,
            ' makes LetsExecute do nothing.
            LetsExecute(MyNewCalculatedColumns)
        End If
    End Sub

    ''' <summary>
    ''' Runs the given MDX only if it is non-empty, first deciding from the current measures whether
    ''' exception formatting stays on.
    ''' </summary>
    Private Sub LetsExecute(ByVal MyMdx As String)
        If MyMdx <> "" Then
            Dim bException As Boolean
            bException = False

            ' Exception handling is examined only when the table style defines exceptions;
            ' otherwise bException stays False.
            If mvarIQueryTableStyle IsNot Nothing AndAlso mvarIQueryTableStyle.IsExceptionDefined Then
                Dim currentIndex As Integer
                Dim myMaxIndex As Integer
                currentIndex = 0
                myMaxIndex = QueryTableResult.QueryMeasures.Count
                ' A measure with an exception defined and both its maximum and minimum equal to
                ' zero sets bException. Every other measure, including one with no exception
                ' defined, goes through RemoveException.
                For currentIndex = 0 To myMaxIndex - 1
                    If QueryTableResult.QueryMeasures(currentIndex).IsExceptionDefined _
                            AndAlso QueryTableResult.QueryMeasures.Item(currentIndex).MaximumValue = 0 _
                            AndAlso QueryTableResult.QueryMeasures.Item(currentIndex).MinimumValue = 0 Then
                        bException = True
                    Else
                        RemoveException(QueryTableResult.QueryMeasures.Item(currentIndex))
                    End If
                Next
            End If
            ' The query runs after the loop, so the measure exception state has already been
            ' updated.
            ExecuteInternalQuery(MyMdx, bException)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when any TableOperationsList entry starts with the pattern, so the match is by
    ''' prefix. For example, "Sum" matches an entry "SumRows". A Nothing result object falls back to
    ''' the current QueryTableResult.
    ''' </summary>
    Public Function TableOperationsList_Contains(ByVal pattern As String, ByVal qtr As QueryContext.QueryTableResult) As Boolean
        If qtr Is Nothing Then qtr = QueryTableResult
        Dim element As String
        For Each element In qtr.TableOperationsList
            If element.StartsWith(pattern) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Adds addElement only if no entry already starts with the operation prefix, and returns False
    ''' without adding when one does. Because qtr is ByRef, a caller passing Nothing gets back the
    ''' current QueryTableResult in its variable.
    ''' </summary>
    Public Function TableOperationsList_Add(ByVal operation As String, ByVal addElement As String, ByRef qtr As QueryContext.QueryTableResult) As Boolean
        If qtr Is Nothing Then qtr = QueryTableResult
        Dim element As String

        For Each element In qtr.TableOperationsList
            If element.StartsWith(operation) Then Return False
        Next

        ' The prefix that is checked and the element that is added are separate arguments, so
        ' addElement does not have to start with operation.
        qtr.TableOperationsList.Add(addElement)

        Return True
    End Function

    ''' <summary>
    ''' Removes every entry that starts with the operation prefix and keeps the others in order; it
    ''' returns True whether or not anything was removed. As in Add, a Nothing qtr is replaced
    ''' through ByRef with the current result.
    ''' </summary>
    Public Function TableOperationsList_Remove(ByVal operation As String, ByRef qtr As QueryContext.QueryTableResult) As Boolean
        If qtr Is Nothing Then qtr = QueryTableResult

        Dim newArr As New List(Of String)
        Dim element As String

        For Each element In qtr.TableOperationsList
            If Not element.StartsWith(operation) Then
                newArr.Add(element)
            End If
        Next
        ' The list is cleared and refilled instead of being replaced, so the TableOperationsList
        ' object held by qtr stays the same and only its contents change.
        qtr.TableOperationsList.Clear()
        For Each element In newArr
            qtr.TableOperationsList.Add(element)
        Next

        Return True
    End Function

    ''' <summary>
    ''' Puts the Sum entries ahead of the Avg entries when sumFirst is True, and the reverse when it
    ''' is False, keeping each group's original order. For example, [Avg1, Sum1, Avg2] with sumFirst
    ''' gives [Sum1, Avg1, Avg2].
    ''' </summary>
    Public Function TableOperationsList_Sort(ByVal sumFirst As Boolean, ByRef qtr As QueryContext.QueryTableResult) As Boolean

        If qtr Is Nothing Then qtr = QueryTableResult

        Dim newArr As New List(Of String)
        Dim element As String

        ' The first pass takes only the group that should come first.
        For Each element In qtr.TableOperationsList
            If sumFirst AndAlso element.StartsWith("Sum") Then
                newArr.Add(element)
            ElseIf Not sumFirst AndAlso element.StartsWith("Avg") Then
                newArr.Add(element)
            End If
        Next

        ' The second pass appends the other group after the first.
        For Each element In qtr.TableOperationsList
            If Not sumFirst AndAlso element.StartsWith("Sum") Then
                newArr.Add(element)
            ElseIf sumFirst AndAlso element.StartsWith("Avg") Then
                newArr.Add(element)
            End If
        Next

        ' As in Remove, the existing list is cleared and refilled in place with the reordered
        ' entries.
        qtr.TableOperationsList.Clear()
        For Each element In newArr
            qtr.TableOperationsList.Add(element)
        Next

        Return False
    End Function

#End Region

End Class

End Namespace
