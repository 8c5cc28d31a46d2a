' Handles the table's filter commands by building an MDX statement and passing it to
' ExecuteInternalQuery, with a QueryHistory entry in mvarQueryInternalBase naming the step.
' OnFilterMember reads the member stored in a menu item's Tag, which may be a parsed table member
' or an ADOMD Member. It then either rebuilds the query without that member's hierarchy, uses the
' drill-down filter MDX, or falls back to GetFilterMdx. OnFilterMemberMoreOptions takes its MDX
' from DialogRemoveDimensionMembers. OnAddFilter_CLipboardExternal runs DialogSelectDimension and
' then either forwards the chosen members to DesignerCommandClick in designer mode or assembles a
' WITH/SELECT/FROM/WHERE statement from pipe-separated pieces.
Imports Microsoft.VisualBasic
Imports System
Imports GarroTix.Strings
Imports System.Data.OleDb
Imports System.Windows.Forms

Imports GarroTix.Orion.Utility
Imports GarroTix.Collections
Imports GarroTix.Common

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.ControlBase
Imports GarroTix.MiniGraph
Imports GarroTix.WinForms

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements IQueryGridSyle

    ''' <summary>
    ''' Reacts to a filter menu click. The sender must be a ToolStripMenuItem whose Tag carries the
    ''' member; any other sender leaves the query untouched. MDX stays empty until a branch fills
    ''' it, and only a non-empty result is executed at the end.
    ''' </summary>
    Protected Overrides Sub OnFilterMember(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Filter selected member
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Apply the selected member caption, unique name and Friendly name
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim MDX As String = ""

        ' A null sender ends the handler with nothing built or executed.
        If sender Is Nothing Then
            'do nothing
        Else

            ' The types are compared exactly, so a class derived from ToolStripMenuItem is also
            ' rejected here.
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
            Dim MyMenuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

            If MyMenuItem Is Nothing Then Exit Sub
            ' A menu item without a Tag has no member to filter on, so the handler stops before
            ' any history entry is created.
            If MyMenuItem.Tag Is Nothing Then Exit Sub

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
            ' The history entry is created before the Tag type is tested. If the Tag is neither
            ' member type, this Filter entry still replaces the previous one even though no query
            ' runs.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.Filter)

            Select Case True
                ' Select Case True runs the first case whose type test holds. Each test is an
                ' exact type match, so a Tag of any other type falls through with MDX left empty.
                Case MyMenuItem.Tag.GetType Is GetType(QueryTableParserMember)
                    Dim MyMember As QueryTableParserMember = CType(MyMenuItem.Tag, QueryTableParserMember)
                    If MyMember Is Nothing Then Exit Sub

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' Keep the dimension members list before the filtering
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    Dim DimensionMembers As QueryTableParserMembers = QueryTableResult.GetDimensionMembers(MyMember, True)

                    ' The number of members returned for this member's dimension picks the
                    ' strategy. One member means filtering removes the whole hierarchy from the
                    ' query, more than one goes through the drill-down filter, and zero leaves MDX
                    ' empty so the GetFilterMdx fallback applies.
                    Select Case DimensionMembers.Count
                        Case 1

                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                            'If one member will be filtered and the Filtered Dimension members will set to zero, use the original where clause and add the 
                            'hierarchy of the current hierarchy
                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                            Dim MyHeirarchyList As New CPStrings
                            ' The axis recorded on the parsed member decides which axis's
                            ' hierarchy list is read and rebuilt; a member on any other axis
                            ' leaves MDX empty.
                            Select Case MyMember.TableAxisIndex

                                Case TableAxisIndexEnum.ColumnAxis
                                    QueryTableResult.ExtractColumnDimensions(MyHeirarchyList, True)

                                    'Do nothing if there is only one column hierarchy
                                    If MyHeirarchyList.Count <= 1 Then
                                        'do nothing
                                    Else
                                        ' Example: if the columns hold Time and Product and the
                                        ' member belongs to Product, the list becomes Time alone
                                        ' and GetColumnDimensionMdx regenerates the column axis
                                        ' from it. With a single column hierarchy MDX stays empty
                                        ' and the fallback applies.
                                        If MyHeirarchyList.Count > 1 AndAlso Not MyHeirarchyList.Item(MyMember.HierarchyUniqueName) Is Nothing Then
                                            MyHeirarchyList.Remove(MyMember.HierarchyUniqueName)
                                            MDX = QueryTableResult.GetColumnDimensionMdx(MyHeirarchyList)
                                        End If
                                    End If

                                Case TableAxisIndexEnum.RowAxis
                                    ' Unlike the column case, a single row hierarchy is not left
                                    ' to the fallback but replaced by a statement that keeps only
                                    ' axis 0.
                                    QueryTableResult.ExtractRowDimensions(MyHeirarchyList, True)

                                    'Do nothing if there is only one row hierarchy
                                    If MyHeirarchyList.Count <= 1 Then
                                        'FOr the same member selection ( e.g. filter on the same row hierarhy
                                        'the mdx builder of the field list is used
                                        If QueryTableResult.QueryAxisObjects.Count > 0 Then
                                            ' Pieces are joined with a pipe after each one, and
                                            ' the whole string goes to
                                            ' CommonRoutines.OptimizeMdxCommand. WITH and WHERE
                                            ' are added only when the current query has them, so
                                            ' existing calculated members and slicers carry over
                                            ' while the row axis is dropped.
                                            If Not QueryTableResult.WithClause = "" Then
                                                MDX = MDX & "WITH|" & QueryTableResult.WithClause & "|"
                                            End If
                                            MDX = MDX & "SELECT|"
                                            MDX = MDX & QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                                            MDX = MDX & "ON AXIS(0)|"
                                            MDX = MDX & "FROM|"
                                            MDX = MDX & QueryTableResult.CubeName & "|"
                                            If Not QueryTableResult.WhereClause = "" Then
                                                MDX = MDX & "WHERE|" & QueryTableResult.WhereClause
                                            End If
                                            MDX = CommonRoutines.OptimizeMdxCommand(MDX)

                                        End If
                                    End If

                                    ' This test and the single-hierarchy branch above are
                                    ' exclusive by count, so at most one of them sets MDX. The
                                    ' member's hierarchy must also be in the list before it is
                                    ' removed.
                                    If MyHeirarchyList.Count > 1 AndAlso Not MyHeirarchyList.Item(MyMember.HierarchyUniqueName) Is Nothing Then
                                        MyHeirarchyList.Remove(MyMember.HierarchyUniqueName)
                                        MDX = QueryTableResult.GetRowDimensionMdx(MyHeirarchyList)
                                    End If

                            End Select

                        ' With several members in the dimension, the drill-down object produces
                        ' the filter statement for a TableMember wrapping this member.
                        Case Is > 1
                            'In Case none of the above, MDX will be zero.
                            'This is the case that the multiple dimension member should be removed and 
                            'the filtering process is like Remove dimension selection
                            MDX = QueryTableResult.QueryDrillDown.GetFilterMdx(New TableMember(MyMember))
                    End Select

                    ' Fallback for every path that left MDX empty: a zero member count, a single
                    ' column hierarchy, or a hierarchy not found in the list.
                    If MDX = "" Then MDX = GetFilterMdx(MyMember)

                    ' FriendlyName is the localized filter label followed by the caption in
                    ' parentheses; e.g. a caption Bikes gives the label then (Bikes).
                    mvarQueryInternalBase.ShortName = MyMember.Caption
                    mvarQueryInternalBase.ItemUniqueName = MyMember.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_FILTER & "(" & MyMember.Caption & ")"

                ' ADOMD members follow the same decisions, but the axis comes from
                ' GetTableAxisIndex and the hierarchy name from
                ' mvarCurrentCube.GetParentHeirarchyUniqueName.
                Case MyMenuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)

                    Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(MyMenuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' Keep the dimension members list before the filtering
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    Dim DimensionMembers As QueryAdomdCellMembers = QueryTableResult.GetDimensionMembers(MyMember, GetTableAxisIndex(MyMember))

                    ' The same count rule as for parsed members applies: one member rebuilds
                    ' without the hierarchy, more than one uses the drill-down filter, and zero
                    ' falls back to GetFilterMdx.
                    Select Case DimensionMembers.Count
                        Case 1
                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                            'If one member will be filtered and the Filtered Dimension members will set to zero, use the original where clause and add the 
                            'hierarchy of the current hierarchy
                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                            Select Case GetTableAxisIndex(MyMember)
                                Case TableAxisIndexEnum.ColumnAxis
                                    'Do nothing if there is only one column hierarchy
                                    If Not QueryTableResult.CPColumnQueryHierarchies Is Nothing Then
                                        ' The other column hierarchies are copied in their
                                        ' original order, skipping the member's own. This needs at
                                        ' least two column hierarchies with the member's hierarchy
                                        ' among them; otherwise MDX stays empty.
                                        If QueryTableResult.CPColumnQueryHierarchies.Count > 1 Then
                                            Dim MyColumnHeirarchies As New CPStrings
                                            If Not QueryTableResult.CPColumnQueryHierarchies.Item(mvarCurrentCube.GetParentHeirarchyUniqueName(MyMember)) Is Nothing Then
                                                For Each EachHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In QueryTableResult.CPColumnQueryHierarchies
                                                    If EachHeirarchy.UniqueName.Equals(mvarCurrentCube.GetParentHeirarchyUniqueName(MyMember)) = False Then
                                                        MyColumnHeirarchies.Add(EachHeirarchy.UniqueName)
                                                    End If
                                                Next
                                                MDX = QueryTableResult.GetColumnDimensionMdx(MyColumnHeirarchies)
                                            End If
                                        End If
                                    End If

                                Case TableAxisIndexEnum.RowAxis
                                    'Do nothing if there is only one row hierarchy
                                    If Not QueryTableResult.CPRowQueryHierarchies Is Nothing Then
                                        ' The row names are copied into a fresh list, so the tests
                                        ' below work on that copy and the Remove call leaves
                                        ' QueryTableResult's own collection as it was.
                                        If QueryTableResult.CPRowQueryHierarchies.Count > 0 Then
                                            Dim MyRowHeirarchies As New CPStrings
                                            For Each EachHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In QueryTableResult.CPRowQueryHierarchies
                                                MyRowHeirarchies.Add(EachHeirarchy.UniqueName)
                                            Next

                                            ' With at most one row hierarchy, the statement is
                                            ' rebuilt from the WITH clause, axis 0, the cube and
                                            ' the WHERE clause, dropping the rows axis as in the
                                            ' parsed-member branch.
                                            If MyRowHeirarchies.Count <= 1 AndAlso QueryTableResult.QueryAxisObjects.Count > 0 Then
                                                If Not QueryTableResult.WithClause = "" Then
                                                    MDX = MDX & "WITH|" & QueryTableResult.WithClause & "|"
                                                End If
                                                MDX = MDX & "SELECT|"
                                                MDX = MDX & QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                                                MDX = MDX & "ON AXIS(0)|"
                                                MDX = MDX & "FROM|"
                                                MDX = MDX & QueryTableResult.CubeName & "|"
                                                If Not QueryTableResult.WhereClause = "" Then
                                                    MDX = MDX & "WHERE|" & QueryTableResult.WhereClause
                                                End If
                                                MDX = CommonRoutines.OptimizeMdxCommand(MDX)

                                            End If

                                            ' With several row hierarchies, the member's parent
                                            ' hierarchy is removed from the copy and
                                            ' GetRowDimensionMdx regenerates the row axis from the
                                            ' remaining names.
                                            If MyRowHeirarchies.Count > 1 AndAlso Not QueryTableResult.CPRowQueryHierarchies.Item(mvarCurrentCube.GetParentHeirarchyUniqueName(MyMember)) Is Nothing Then
                                                MyRowHeirarchies.Remove(mvarCurrentCube.GetParentHeirarchyUniqueName(MyMember))
                                                MDX = QueryTableResult.GetRowDimensionMdx(MyRowHeirarchies)
                                            End If
                                        End If

                                    End If

                            End Select
                        Case Is > 1
                            ' For an ADOMD member the TableMember is also given its parent level
                            ' and axis, which are looked up here rather than read from the member.
                            MDX = QueryTableResult.QueryDrillDown.GetFilterMdx(New TableMember(MyMember, mvarCurrentCube.GetParentLevel(MyMember), GetTableAxisIndex(MyMember)))

                    End Select

                    ' Fallback when no branch produced a statement; the second argument is passed
                    ' as Nothing.
                    If MDX = "" Then MDX = GetFilterMdx(MyMember, Nothing)

                    mvarQueryInternalBase.ShortName = MyMember.Caption
                    mvarQueryInternalBase.ItemUniqueName = MyMember.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_FILTER & "(" & MyMember.Caption & ")"

            End Select

            ' Nothing runs while MDX is still empty, for example when the Tag was of an
            ' unrecognized type.
            If Not MDX = "" Then ExecuteInternalQuery(MDX, False)

        End If


    End Sub

    ''' <summary>
    ''' Opens the remove-members dialog for the current result and runs whatever MDX it returns. It
    ''' needs a result, a current cube and a cell set. The history entry is replaced before the
    ''' dialog opens, so cancelling still leaves a Filter_More entry with no new query run.
    ''' </summary>
    Public Overrides Sub OnFilterMemberMoreOptions(ByVal sender As Object, ByVal e As EventArgs)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Filter selected member
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Apply the selected member caption, unique name and Friendly name
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim MDX As String = ""

        If QueryTableResult Is Nothing Then Exit Sub
        If mvarCurrentCube Is Nothing Then Exit Sub
        If QueryTableResult.CellSet Is Nothing Then Exit Sub

        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.Filter_More)
        ' The short name and item name are the fixed text "Filter more", and the friendly label is
        ' the localized filter label followed by a plus sign.
        mvarQueryInternalBase.ShortName = "Filter more"
        mvarQueryInternalBase.ItemUniqueName = "Filter more"
        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_FILTER & "+"
        Dim MyDialog As New DialogRemoveDimensionMembers(QueryTableResult)
        MyDialog.ImageList16 = ImageList16
        MyDialog.ImageList16Olap = ImageList16Olap
        MyDialog.SetButtonIcons()

        ' The wait cursor covers only the IntialiseControlState call and is restored before the
        ' modal dialog appears. Both changes are skipped when TopLevelControl is Nothing.
        If Not TopLevelControl Is Nothing Then TopLevelControl.Cursor = Cursors.WaitCursor
        MyDialog.IntialiseControlState()

        If Not TopLevelControl Is Nothing Then TopLevelControl.Cursor = Cursors.Default
        MyDialog.ShowDialog(Me)

        ' The MDX is taken only on DialogOk. The dialog is closed and disposed in either case, and
        ' an empty command leaves the current query as it is.
        If MyDialog.DialogOk = True Then
            MDX = MyDialog.MdxCommand
        End If
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing

        If Not MDX = "" Then ExecuteInternalQuery(MDX, False)
    End Sub

    ''' <summary>
    ''' Adds a filter starting from MyLevel through DialogSelectDimension. The dialog's results are
    ''' copied into locals before it is disposed. In designer mode the chosen filter members go to
    ''' DesignerCommandClick; otherwise an MDX statement is built, an AddFilter history entry is
    ''' recorded and the query is executed.
    ''' </summary>
    Private Sub OnAddFilter_CLipboardExternal(ByRef MyLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level, ByRef mm As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
        Dim MyTableAxisIndex As TableAxisIndexEnum
        Dim MDX As String = ""
        Dim DialogMdx As String = ""
        Dim WhereFilter As String
        Dim WhereClause2005 As String = ""
        Dim WithMember As String = ""

        If QueryTableResult Is Nothing Then Exit Sub
        If mvarCurrentCube Is Nothing Then Exit Sub
        If QueryTableResult.CellSet Is Nothing Then Exit Sub

        Dim ColumnDimensions As QueryStrings = Nothing
        Dim RowDimensions As QueryStrings = Nothing
        Dim FilterObjects As ParserObjects = Nothing
        Dim SelectedHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
        ' The current column and row dimension lists are filled here and handed to the dialog's
        ' InitialiseControlState.
        QueryTableResult.GetDimensions(ColumnDimensions, RowDimensions)

        Dim MyDialog As New DialogSelectDimension(mvarCurrentCube, True)
        MyDialog.TreeViewDimensions.ImageList = ImageList16Olap
        MyDialog.TreeViewControl.ImageList = ImageList16Olap
        MyDialog.TreeViewLevel.ImageList = ImageList16Olap
        MyDialog.ImageList16 = ImageList16
        MyDialog.ImageList16Olap = ImageList16Olap
        MyDialog.InitialiseControlState(ColumnDimensions, RowDimensions)

        ' When the query already has a WHERE clause, the dialog is seeded with the members of the
        ' cell set's filter axis.
        If Not QueryTableResult.WhereClause = "" Then
            MyDialog.InitialiseFilterMembers(QueryTableResult.CellSet.FilterAxis)
        End If

        ' A WHERE clause with no parsed filter axis shows a notice containing the clause.
        ' CheckWHEREwhenFilterAxisDoesNotExist then decides for MyLevel's hierarchy whether to go
        ' on; a False result disposes the dialog and stops before it is shown.
        If Not QueryTableResult.WhereClause = "" AndAlso QueryTableResult.FilterAxis Is Nothing Then
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0032_FILTER_AXIS_NO_DEF & "," & vbCrLf & My.Resources.CubePlayerLocalization.Z0032_FILTER_AXIS_NO_DEF_1 & ":" & vbCrLf & vbCrLf & QueryTableResult.WhereClause, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            If Not QueryTableResult.CheckWHEREwhenFilterAxisDoesNotExist(MyLevel.Heirarchy, QueryTableResult.WhereClause) Then
                MyDialog.Dispose()
                Exit Sub
            End If
        End If

        MyDialog.AddFilter(MyLevel)
        MyDialog.ShowDialog(Me)

        ' Everything needed later is copied out here, because the dialog is disposed right after.
        ' Filter parser objects are taken only for the filter axis, and WhereClause2005 only when
        ' a WHERE clause exists. On cancel all of these stay empty, so both paths below end
        ' without running a query.
        If MyDialog.DialogOk Then
            DialogMdx = MyDialog.MdxCommand
            MyTableAxisIndex = MyDialog.TableAxisIndex
            If Not QueryTableResult.WhereClause = "" Then
                WhereClause2005 = MyDialog.GetWhereClause2005(QueryTableResult)
            End If
            If MyTableAxisIndex = TableAxisIndexEnum.FilterAxis Then FilterObjects = MyDialog.FilterParserObjects
            WithMember = MyDialog.WithMemberExpression
            SelectedHeirarchy = MyDialog.Heirarchy
        End If
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing

        CheckForDesigner()

        ' IsItDesigner is read after CheckForDesigner runs, and chooses between forwarding the
        ' selection and building MDX here.
        If IsItDesigner Then
            Dim HierarchyUniqueName As String = ""
            Dim UniqueNames As New CPStrings
            Try
                IsItDesigner = False
                Dim MyParserObjects As ParserObjects = FilterObjects
                ' Only filter-axis selections produce parser objects, so a row or column choice,
                ' or a cancel, ends the method here with nothing forwarded.
                If Not MyParserObjects Is Nothing AndAlso MyParserObjects.Count > 0 Then
                    Dim UniqueName As String = ""
                    ' The hierarchy name is taken from the first object alone, while every
                    ' object's unique name is collected.
                    HierarchyUniqueName = MyParserObjects(0).HierarchyUniqueName
                    For Index As Integer = 0 To MyParserObjects.Count - 1
                        UniqueName = MyParserObjects(Index).UniqueName
                        UniqueNames.Add(UniqueName)
                    Next
                Else
                    Exit Sub
                End If

                ' If the first level name contains measuresHUn, compared without regard to case,
                ' the AddFilterMeasure command is sent; anything else sends AddFilter.
                If MyParserObjects(0).LevelUniqueName.ToUpper().Contains(measuresHUn.ToUpper()) Then
                    DesignerCommandClick(UniqueNames, Nothing, "AddFilterMeasure", False, HierarchyUniqueName, Nothing, "199", "", Nothing, Nothing)
                Else
                    DesignerCommandClick(UniqueNames, Nothing, "AddFilter", False, HierarchyUniqueName, Nothing, "199", "", Nothing, Nothing)
                End If
            Catch ex As Exception
                ' Any exception raised while forwarding is passed to GarroTix.Orion.Utility.E
                ' instead of propagating.
                GarroTix.Orion.Utility.E(ex)
            End Try
        Else
            WhereFilter = ""
            ' For the filter axis, the statement keeps the current axes and adds the chosen
            ' members to the slicer; other axes go through GetAddDimensionMdx.
            If MyTableAxisIndex = TableAxisIndexEnum.FilterAxis Then
                If FilterObjects Is Nothing Then Exit Sub
                If FilterObjects.Count <= 0 Then Exit Sub

                Dim FilterWithCommand As String = ""
                Dim MyParserDesigner As New ParserDesigner(True, True)
                MyParserDesigner.measuresHUN = measuresHUn
                ' ParserDesigner turns the filter objects into WhereFilter and exposes filter
                ' members. Those members are copied into a new collection for
                ' GetFilterWithCommand.
                WhereFilter = MyParserDesigner.WhereClause(FilterObjects, False)

                Dim MyFilterMembers As New ParserFilterMembers
                If Not MyParserDesigner.ParserFilterMembers Is Nothing AndAlso MyParserDesigner.ParserFilterMembers.Count > 0 Then
                    For Each EachFilterMember As ParserFilterMember In MyParserDesigner.ParserFilterMembers
                        MyFilterMembers.Add(EachFilterMember)
                    Next
                End If

                If Not MyFilterMembers Is Nothing AndAlso MyFilterMembers.Count > 0 Then FilterWithCommand = MyParserDesigner.GetFilterWithCommand(MyFilterMembers)

                ' WITH is written once: either before the existing clause with the filter
                ' definitions after it, or before the filter definitions alone when the query had
                ' none.
                If Not QueryTableResult.WithClause = "" Then
                    MDX = MDX & "WITH|" & QueryTableResult.WithClause & "|"
                    If Not FilterWithCommand = "" Then MDX = MDX & FilterWithCommand & "|"
                Else
                    If Not FilterWithCommand = "" Then MDX = MDX & "WITH|" & FilterWithCommand & "|"
                End If

                MDX = MDX & "SELECT|"
                ' Without at least one axis clause there is nothing to select, so the partly built
                ' string is discarded.
                If QueryTableResult.QueryAxisObjects.Count <= 0 Then Exit Sub
                MDX = MDX & QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                MDX = MDX & "ON AXIS(0)|"
                ' Axis 1 is added only when the current query has a second axis clause.
                If QueryTableResult.QueryAxisObjects.Count > 1 Then
                    MDX = MDX & ",|"
                    MDX = MDX & QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                    MDX = MDX & "ON AXIS(1)|"
                End If
                MDX = MDX & "FROM|"
                MDX = MDX & QueryTableResult.CubeName & "|"

                ' Both slicers are merged into one parenthesized tuple. Example: WhereClause2005 A
                ' and WhereFilter B give WHERE|(|A,|B||) before optimization; B alone gives
                ' WHERE|(|B|), and with neither no WHERE is written.
                If Not WhereClause2005 = "" Then
                    MDX = MDX & "WHERE|(|" & WhereClause2005
                    If Not WhereFilter = "" Then
                        MDX = MDX & ",|"
                        MDX = MDX & WhereFilter & "|"
                    End If
                    MDX = MDX & "|)"
                Else
                    If Not WhereFilter = "" Then
                        MDX = MDX & "WHERE|(|" & WhereFilter
                        MDX = MDX & "|)"
                    End If
                End If
                MDX = CommonRoutines.OptimizeMdxCommand(MDX)
            Else
                If Not DialogMdx = "" Then
                    ' For row or column placement, the dialog's MDX is merged into the current
                    ' query for MyLevel's hierarchy, together with the WITH member expression and
                    ' the axis chosen in the dialog.
                    MDX = QueryTableResult.GetAddDimensionMdx(MyLevel.Heirarchy, DialogMdx, WithMember, MyTableAxisIndex, False, 1)
                    MDX = CommonRoutines.OptimizeMdxCommand(MDX)
                End If
            End If

            If MDX = "" Then Exit Sub
            ' Cell properties are appended after optimization, separated by a blank line, so they
            ' stay at the end of the statement.
            If Not QueryTableResult.CellPropertiesClause = "" Then MDX = MDX & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause

            ' Here the history entry is created only once a statement exists, unlike the two
            ' filter handlers above.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.AddFilter)

            ' If the dialog returned no hierarchy, the entry's names are not set.
            If Not SelectedHeirarchy Is Nothing Then
                ' A hierarchy whose unique name differs from its dimension's is shown as
                ' Dimension.Hierarchy, e.g. Product.Category, and its item name joins both unique
                ' names; otherwise the dimension alone is used. In both cases WhereFilter, when
                ' present, becomes the short name.
                If Not SelectedHeirarchy.Dimension.UniqueName = SelectedHeirarchy.UniqueName Then
                    If Not WhereFilter = "" Then
                        mvarQueryInternalBase.ShortName = WhereFilter
                    Else
                        mvarQueryInternalBase.ShortName = SelectedHeirarchy.Dimension.Name & "." & SelectedHeirarchy.Name
                    End If
                    mvarQueryInternalBase.ItemUniqueName = SelectedHeirarchy.Dimension.UniqueName & "." & SelectedHeirarchy.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_ADD_FILTER & "(" & mvarQueryInternalBase.ShortName & ")"
                Else
                    If Not WhereFilter = "" Then
                        mvarQueryInternalBase.ShortName = WhereFilter
                    Else
                        mvarQueryInternalBase.ShortName = SelectedHeirarchy.Dimension.Name
                    End If
                    mvarQueryInternalBase.ItemUniqueName = SelectedHeirarchy.Dimension.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_ADD_FILTER & "(" & mvarQueryInternalBase.ShortName & ")"
                End If
            End If

            ' The statement is run only if it is still non-empty after cell properties and history
            ' naming.
            If Not MDX = "" Then ExecuteInternalQuery(MDX, False)
        End If
    End Sub

End Class
End Namespace
