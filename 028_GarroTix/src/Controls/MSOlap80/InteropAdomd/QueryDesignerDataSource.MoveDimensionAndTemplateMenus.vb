' Backs a list view of OLAP items (members, levels, hierarchies, dimensions, measures) whose
' context-menu handlers act on the shared mvarSelectedItem and on the Tag objects of the
' ListViewControl items. Most actions do not change the pivot layout here; they raise
' PropertyChanged with a PropertyEnum value and a payload, and subscribers do the work. The Find
' action instead calls a form method named "DesignerFindDispatcher" by reflection. Public
' _External methods let other components move or expand a hierarchy by its unique-name string.
' Measure-template menus build a derived Measure and drop it back onto the list. A time-level
' picker dialog is seeded from the time hierarchies found on the row and column data sources.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Editors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.XMLA
Imports GarroTix.Connectors.MSOlap80.InteropAdomd
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Constants.MSOlap80.AdomdConstants

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region "Designer procedures: Changing members, moving dimensions"

    ''' <summary>
    ''' Acts only on a left-button release with a selection; the selected object itself is the event
    ''' payload, so showing properties is left to subscribers.
    ''' </summary>
    Private Sub OnMenuProperties(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuProperties.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        If mvarSelectedItem Is Nothing Then Exit Sub
        RaiseEvent PropertyChanged(Me, PropertyEnum.Properties, mvarSelectedItem)
    End Sub


    ''' <summary>
    ''' Builds caption and unique-name strings describing the selected item, then passes them to the
    ''' hosting form's dispatcher so that form can locate the item in its tree.
    ''' </summary>
    Private Sub OnMenuFindOnTreeView_External(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuFind.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        Dim _FindForm As System.Windows.Forms.Form = Me.FindForm()
        ' The dispatcher target is the seventh ancestor in the Parent chain, cast to Form, so this
        ' depends on the control sitting at exactly that nesting depth.
        Dim _ParentForm As System.Windows.Forms.Form = CType(Parent.Parent.Parent.Parent.Parent.Parent.Parent, System.Windows.Forms.Form)
        If _ParentForm Is Nothing Then Exit Sub
        ' Lookup is by name only; if the form has no public method of that name, myMethod is
        ' Nothing and the later Invoke ends in the Catch message box.
        Dim myMethod As System.Reflection.MethodInfo = _ParentForm.GetType.GetMethod("DesignerFindDispatcher")
        Dim HelperString As String
        Dim HelperMember As String = ""
        Dim HelperHierarchy As String = ""
        Dim HelperDimension As String = ""
        Dim IsTime As String = ""
        Dim HelperLevel As String = ""
        ' Default tab; replaced below by "MEASURES" or "TIME" depending on the kind of the
        ' selected item's hierarchy.
        Dim TabId As String = "STANDARD"
        Dim ToBeExpanded As String = ""
        Dim HelperMeasure As String = ""
        Dim _ListItem As System.Windows.Forms.ListViewItem = Nothing
        Dim _MenuItem As System.Windows.Forms.ToolStripMenuItem
        Try
            ' The test compares exact types, so any sender that is not exactly a ToolStripMenuItem
            ' leaves the Try block with no dispatch and no message.
            If sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                _MenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
            Else
                Exit Try
            End If
            If _MenuItem Is Nothing Then Exit Sub
            If mvarSelectedItem Is Nothing Then Exit Sub
            Dim _Hierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy
            ' Every selectable item must implement IHierarchy; if the cast or caption read fails,
            ' the handler returns silently. The caption set here is only a default that the
            ' branches below overwrite.
            Try
                _Hierarchy = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)
                HelperHierarchy = CType(_Hierarchy.Heirarchy, Heirarchy).Caption
            Catch ex As Exception
                Exit Sub
            End Try
            ' Branches match exact runtime types. An unlisted type keeps the default caption with
            ' empty level and dimension strings, and is still dispatched.
            If mvarSelectedItem.GetType Is GetType(Member) Then

                Dim _Member As Member = TryCast(mvarSelectedItem, Member)

                If _Member Is Nothing Then Exit Sub

                ' For a member with a level, the "hierarchy" argument carries the level caption
                ' and the level argument the level unique name. Without a level both fall back to
                ' the member's hierarchy.
                If Not _Member.Level Is Nothing Then
                    HelperHierarchy = CType(_Member.Level, Level).Caption
                    HelperLevel = CType(_Member.Level, Level).UniqueName
                Else
                    HelperHierarchy = CType(_Member.Heirarchy, Heirarchy).Caption
                    HelperLevel = CType(_Member.Heirarchy, Heirarchy).UniqueName
                End If

                HelperDimension = CType(_Member.Heirarchy, Heirarchy).UniqueName

            ElseIf mvarSelectedItem.GetType Is GetType(Measure) Then
                Dim _Measure As Measure = TryCast(mvarSelectedItem, Measure)

                If _Measure Is Nothing Then Exit Sub

                ' A measure without a level is not dispatched. Otherwise the hierarchy argument
                ' holds the measure's own unique name, and the measure argument holds its caption.
                If Not _Measure.Level Is Nothing Then
                    HelperHierarchy = CType(_Measure, BaseObject).UniqueName
                    HelperMeasure = CType(_Measure, BaseMember).MemberCaption
                    HelperLevel = CType(_Measure.Heirarchy, Heirarchy).UniqueName
                Else
                    Exit Sub
                End If

                HelperDimension = CType(_Measure.Heirarchy, Heirarchy).UniqueName

            ElseIf mvarSelectedItem.GetType Is GetType(Level) Then
                Dim _Level As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = TryCast(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                If _Level Is Nothing Then Exit Sub

                HelperHierarchy = CType(_Level, BaseOlapElement).Caption
                HelperLevel = CType(_Level, Level).UniqueName
                HelperDimension = CType(_Level.Heirarchy, Heirarchy).UniqueName


            ElseIf mvarSelectedItem.GetType Is GetType(CPLevel) Then
                Dim _Level As CPLevel = TryCast(mvarSelectedItem, CPLevel)
                If _Level Is Nothing Then Exit Sub

                HelperHierarchy = CType(_Level.Heirarchy, Heirarchy).Caption
                HelperLevel = CType(_Level.Heirarchy, Heirarchy).UniqueName
                HelperDimension = CType(_Level.Heirarchy, Heirarchy).UniqueName

            ElseIf mvarSelectedItem.GetType Is GetType(CPMember) Then
                Dim _Member As CPMember = TryCast(mvarSelectedItem, CPMember)
                If _Member Is Nothing Then Exit Sub

                HelperHierarchy = CType(_Member.Heirarchy, Heirarchy).Caption
                HelperLevel = CType(_Member.Heirarchy, Heirarchy).UniqueName
                HelperDimension = CType(_Member.Heirarchy, Heirarchy).UniqueName

            ElseIf mvarSelectedItem.GetType Is GetType(Heirarchy) Then
                Dim _Heirarchy As Heirarchy = TryCast(mvarSelectedItem, Heirarchy)
                If _Heirarchy Is Nothing Then Exit Sub

                HelperHierarchy = CType(_Heirarchy, Heirarchy).Caption
                HelperLevel = CType(_Heirarchy, Heirarchy).UniqueName
                HelperDimension = CType(_Heirarchy, Heirarchy).UniqueName


            ElseIf mvarSelectedItem.GetType Is GetType(Dimension) Then
                Dim _Dimension As Dimension = TryCast(mvarSelectedItem, Dimension)
                If _Dimension Is Nothing Then Exit Sub

                HelperHierarchy = CType(_Dimension, BaseOlapElement).Caption
                HelperLevel = CType(_Dimension, BaseObject).UniqueName
                HelperDimension = CType(_Dimension, BaseObject).UniqueName
            End If

            ' The measures check runs first, so a hierarchy flagged as both measure and time opens
            ' the "MEASURES" tab.
            If _Hierarchy.Heirarchy.IsMeasureHierarchy Then
                TabId = "MEASURES"
            ElseIf _Hierarchy.Heirarchy.IsTimeHierarchy Then
                TabId = "TIME"
            End If

            ' The array order must match the dispatcher's parameter list: sender, empty EventArgs,
            ' list item (always Nothing here), hierarchy, level, dimension, measure, tab id.
            myMethod.Invoke(_ParentForm, New Object() _
                {sender, EventArgs.Empty, _ListItem, HelperHierarchy, HelperLevel, HelperDimension, HelperMeasure, TabId})

        Catch ex As Exception
            ' Any failure in the block, including a missing dispatcher, ends here with a fixed
            ' message.
            MessageBox.Show("Find on " & "QueryDesignerDataSource" & " OnMenuFindOnTreeView_External", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Marks every row selected; an empty list is a no-op.
    ''' </summary>
    Private Sub OnMenuSelectAll(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuSelectAll.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

        If ListViewControl.Items Is Nothing Then Exit Sub

        If ListViewControl.Items.Count <= 0 Then Exit Sub

        For Each _Item As Windows.Forms.ListViewItem In ListViewControl.Items
            _Item.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' The payload is Nothing; swapping rows and columns is done entirely by subscribers.
    ''' </summary>
    Private Sub OnMenuSwapAxes(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuSwapAxes.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        RaiseEvent PropertyChanged(Me, PropertyEnum.SwapAxes, Nothing)
    End Sub

    Private Sub OnMenuMoveDimensionToRows(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuMoveDimensionToRows.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        MoveDimension(PropertyEnum.DimensionMoveToRow)
    End Sub

    ''' <summary>
    ''' Collects clones of every row in the clicked element's hierarchy and hands them to
    ''' subscribers under the given PropertyEnum. Rows are not removed from this list here.
    ''' </summary>
    Private Sub MoveDimension(ByVal prop As PropertyEnum)

        If mvarSelectedItem Is Nothing Then Exit Sub

        If ListViewControl.Items Is Nothing Then Exit Sub

        If ListViewControl.Items.Count <= 0 Then Exit Sub


        Dim _ListOfObjects As New ArrayList
        Dim _TmpItem As Windows.Forms.ListViewItem

        ' The selection must implement IBaseOlapElement; this cast is outside any handler, so
        ' another type throws to the caller.
        Dim _ClickedOlapElement As IBaseOlapElement = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)

        ListViewControl.BeginUpdate()

        For Each _Item As Windows.Forms.ListViewItem In ListViewControl.Items
            Dim _OlapElement As IBaseOlapElement = CType(_Item.Tag, IBaseOlapElement)
            ' Or evaluates both operands. A row qualifies if IsSameHierarchy reports a match or
            ' the row is the clicked element itself. For example, clicking one level of a
            ' hierarchy gathers every row of that hierarchy.
            If _ClickedOlapElement.IsSameHierarchy(_OlapElement) Or _ClickedOlapElement Is _OlapElement Then
                _TmpItem = CType(_Item.Clone, Windows.Forms.ListViewItem)
                ' Checked is copied explicitly from the source row so the receivers see the same
                ' check state as shown here.
                _TmpItem.Checked = _Item.Checked
                _ListOfObjects.Add(_TmpItem)
            End If
        Next
        Try

        Catch ex As Exception
            MessageBox.Show("Remove hierarchy on " & "QueryDesignerDataSource" & " MoveDimension", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
        ' Raised while BeginUpdate is still in force, so any change subscribers make to this list
        ' view repaints once, at EndUpdate.
        RaiseEvent PropertyChanged(Me, prop, _ListOfObjects)
        ListViewControl.EndUpdate()

        ' Re-applies the selection after subscribers have had a chance to change the rows.
        ListViewSelectItem()
    End Sub


    ''' <summary>
    ''' String-driven move: only rows tagged with an IHierarchy whose hierarchy unique name equals
    ''' Hun are taken. Unlike MoveDimension, they are removed from this list, and the event fires
    ''' after the list has been redrawn.
    ''' </summary>
    Private Sub MoveDimension_External(ByVal prop As PropertyEnum, ByVal Hun As String)

        If ListViewControl.Items Is Nothing Then Exit Sub

        If ListViewControl.Items.Count <= 0 Then Exit Sub

        Dim _ListOfObjects As New ArrayList

        Dim _OlapHierarchy As IHierarchy = Nothing

        ListViewControl.BeginUpdate()

        ' Enumerates a snapshot list, so removing rows from Items inside the loop does not disturb
        ' the enumeration.
        For Each _Item As Windows.Forms.ListViewItem In ListViewControl.Items.Cast(Of Windows.Forms.ListViewItem).ToList()
            Dim _OlapElement As IBaseOlapElement = CType(_Item.Tag, IBaseOlapElement)
            If Not TypeOf _Item.Tag Is IHierarchy Then Continue For
            _OlapHierarchy = CType(_Item.Tag, IHierarchy)
            ' Exact string equality. For example, Hun "[Time].[Calendar]" takes every row of that
            ' hierarchy and no others.
            If (_OlapHierarchy.Heirarchy.UniqueName = Hun) Then
                _ListOfObjects.Add(_Item.Clone)
                ListViewControl.Items.Remove(_Item)
            End If

        Next
        ListViewControl.EndUpdate()
        ListViewControl.Refresh()
        RaiseEvent PropertyChanged(Me, prop, _ListOfObjects)
    End Sub


    ''' <summary>
    ''' Writes myMembers into PivotTableString on every row tagged exactly as Heirarchy whose unique
    ''' name equals Hun. Rows are neither added nor removed.
    ''' </summary>
    Private Sub PivotExpand_External(ByVal prop As PropertyEnum, ByVal Hun As String, ByVal myMembers As String)


        If ListViewControl.Items Is Nothing Then Exit Sub

        If ListViewControl.Items.Count <= 0 Then Exit Sub

        Dim _ListOfObjects As New ArrayList

        Dim _OlapHierarchy As IHierarchy = Nothing

        ListViewControl.BeginUpdate()

        For Each _Item As Windows.Forms.ListViewItem In ListViewControl.Items
            If _Item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                If DirectCast(_Item.Tag, Heirarchy).UniqueName = Hun Then
                    DirectCast(_Item.Tag, Heirarchy).PivotTableString = myMembers
                End If
            End If
        Next
        ListViewControl.EndUpdate()
        ListViewControl.Refresh()
        ' _ListOfObjects is never filled here, so subscribers receive the ItemAdded notification
        ' with an empty list.
        RaiseEvent PropertyChanged(Me, prop, _ListOfObjects)

    End Sub

    ''' <summary>
    ''' Entry point for other components: sender and e are ignored, and only Hun selects the rows.
    ''' </summary>
    Public Sub OnMenuMoveDimensionToColumns_External(ByVal sender As Object, ByVal e As EventArgs, ByVal Hun As String)
        MoveDimension_External(PropertyEnum.DimensionMoveToColumn, Hun)
    End Sub

    Public Sub OnMenuMoveDimensionToRows_External(ByVal sender As Object, ByVal e As EventArgs, ByVal Hun As String)
        MoveDimension_External(PropertyEnum.DimensionMoveToRow, Hun)
    End Sub

    ''' <summary>
    ''' Expansion is reported as PropertyEnum.ItemAdded, not as a move.
    ''' </summary>
    Public Sub OnMenuPivotExpand_External(ByVal sender As Object, ByVal e As EventArgs, ByVal Hun As String, ByVal mymembers As String)
        PivotExpand_External(PropertyEnum.ItemAdded, Hun, mymembers)
    End Sub


    Private Sub OnMenuMoveDimensionToColumns(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuMoveDimensionToColumns.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        MoveDimension(PropertyEnum.DimensionMoveToColumn)
    End Sub

    Private Sub OnMenuMoveDimensionToFilter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuMoveDimensionToFilter.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        MoveDimension(PropertyEnum.DimensionMoveToFilter)
    End Sub

#End Region

#Region "Common controlbase properties"

    Public Overrides Sub Save()

    End Sub

    ''' <summary>
    ''' The image list is assigned before the menus are prepared.
    ''' </summary>
    Public Overrides Overloads Sub InitialiseControlState()
        ListViewControl.SmallImageList = ImageList16Olap
        PrepareInnerQueryMenus()
    End Sub
#End Region

#Region "Test message"

    Public Sub ShowTestMessage()
        MessageBox.Show("QueryDesignerDataSource - Tu sam", "CP", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#End Region

#Region "Select Member, Hierarchy, Level and measures templates"

    ''' <summary>
    ''' Runs only for measure data with a selection that is exactly a Measure. MeasureTemplate
    ''' builds a new Measure from the template constant with seven empty arguments; a Nothing result
    ''' is ignored. The result is tagged "10" before it is dropped on this list.
    ''' </summary>
    Private Sub menuMeasureTemplate_10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMeasureTemplate_10.Click
        Try
            If DataType <> DataTypeEnum.MeasureData Then Exit Sub
            If mvarSelectedItem Is Nothing Then Exit Sub
            If mvarSelectedItem.GetType IsNot GetType(Measure) Then Exit Sub
            Dim _MTemplate As Measure = TryCast(mvarSelectedItem, Measure)
            If _MTemplate Is Nothing Then Exit Sub
            Dim _DropMeasureTemplate As Measure = _MTemplate.MeasureTemplate(POPUP_MENU_MEASURE_TEMPLATE_10, "", "", "", "", "", "", "")
            If _DropMeasureTemplate Is Nothing Then Exit Sub
            _DropMeasureTemplate.MeasureTemplateType = "10"
            DropItemOnListView(_DropMeasureTemplate, True)
        Catch ex As Exception
            MessageBox.Show("Measure template on " & "QueryDesignerDataSource" & " menuMeasureTemplate_10_Click", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the "10" template; only the template constant and the "50" tag differ.
    ''' </summary>
    Private Sub menuMeasureTemplate_50_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMeasureTemplate_50.Click
        Try
            If DataType <> DataTypeEnum.MeasureData Then Exit Sub
            If mvarSelectedItem Is Nothing Then Exit Sub
            If mvarSelectedItem.GetType IsNot GetType(Measure) Then Exit Sub
            Dim _MTemplate As Measure = TryCast(mvarSelectedItem, Measure)
            If _MTemplate Is Nothing Then Exit Sub
            Dim _DropMeasureTemplate As Measure = _MTemplate.MeasureTemplate(POPUP_MENU_MEASURE_TEMPLATE_50, "", "", "", "", "", "", "")
            If _DropMeasureTemplate Is Nothing Then Exit Sub
            _DropMeasureTemplate.MeasureTemplateType = "50"
            DropItemOnListView(_DropMeasureTemplate, True)
        Catch ex As Exception
            MessageBox.Show("Measure template on " & "QueryDesignerDataSource" & " menuMeasureTemplate_50_Click", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns the unique names of time hierarchies placed on columns, then rows, or Nothing when
    ''' there are none. Only the column and row collections are scanned.
    ''' </summary>
    Private Function GetTimeHierarchies() As String()
        Dim HelperColumns As New CPHeirarchies
        Dim HelperRows As New CPHeirarchies
        Dim HelperFilter As New CPHeirarchies

        HelperColumns = CPParentForm.ColumnDataSource.CPHeirarchies
        HelperFilter = CPParentForm.FilterDataSource.CPHeirarchies
        HelperRows = CPParentForm.RowDataSource.CPHeirarchies

        Dim Helper As String = ""
        For Each _CPHeirarchy As CPHeirarchy In HelperColumns
            If _CPHeirarchy.Heirarchy.IsTimeHierarchy Then
                ' Names are joined with a trailing "||". Columns [Time].[Calendar] and rows
                ' [Time].[Fiscal] give "[Time].[Calendar]||[Time].[Fiscal]||", which is trimmed
                ' and split into two names.
                Helper = Helper & _CPHeirarchy.UniqueName & "||"
            End If
        Next
        For Each _CPHeirarchy As CPHeirarchy In HelperRows
            If _CPHeirarchy.Heirarchy.IsTimeHierarchy Then
                Helper = Helper & _CPHeirarchy.UniqueName & "||"
            End If
        Next

        ' With no time hierarchy Helper is "", so the function returns Nothing rather than an
        ' empty array; callers test for Nothing.
        If Helper.Length > 2 Then
            Helper = Helper.Substring(0, Helper.Length - 2)
        Else
            Return Nothing
        End If

        Return Split(Helper, "||")
    End Function

    ''' <summary>
    ''' Lets the user pick a Level through DialogSelectDimensionLevel, seeded from the first time
    ''' hierarchy on rows or columns. Returns Nothing with no cube, no time hierarchy, a cancelled
    ''' dialog or any error.
    ''' </summary>
    Private Function SelectHierarchyLevel(ByVal sender As Object, ByVal e As System.EventArgs) As Level
        If Cube Is Nothing Then Return Nothing
        Dim TimeProperty As String = "ParallelPeriods"
        Dim TimeDimension As String = ""
        Dim _Member As Member = Nothing
        Dim _CLMember As LocalCalculatedMember = Nothing
        Dim _CLSet As LocalCalculatedSet = Nothing
        Try
            Dim _HierarchyLevel As Level = Nothing
            ' TimeProperty is fixed to "ParallelPeriods" above, so this branch is the path every
            ' call takes.
            If TimeProperty = "DDLevel" Or TimeProperty = "ParallelPeriods" Then
                Dim CubeHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing

                Dim CubeDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension
                Dim tmpLevel As String = ""
                Dim _HierarchyUName As String = ""
                Dim _DimensionUName As String = ""
                Dim _TimeHierarchies() As String
                _TimeHierarchies = GetTimeHierarchies()
                If Not _TimeHierarchies Is Nothing AndAlso _TimeHierarchies.Length > 0 Then
                    _HierarchyUName = _TimeHierarchies(0)
                    ' If the cube lookup yields no hierarchy, reading Dimension throws, and the
                    ' outer Catch returns Nothing.
                    CubeHeirarchy = Cube.GetHeirarchyFromString(_HierarchyUName)
                    CubeDimension = CubeHeirarchy.Dimension
                    _DimensionUName = CType(CubeDimension, BaseObject).UniqueName
                    ' With two or more time hierarchies, only the first one's dimension is passed
                    ' and the hierarchy is left blank. For example, Calendar and Fiscal give the
                    ' Time dimension and "".
                    If _TimeHierarchies.Length > 1 Then _HierarchyUName = ""
                Else
                    System.Windows.Forms.MessageBox.Show("You must have at least one time hierarchy in rows or columns.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return Nothing
                End If

                Dim _dlgSelectDimensinLevel As New DialogSelectDimensionLevel(Cube)
                _dlgSelectDimensinLevel.ImageList16 = Me.ImageList16
                _dlgSelectDimensinLevel.ImageList16Olap = Me.ImageList16Olap

                Try
                    ' An initialisation failure only shows its message; the dialog still opens.
                    _dlgSelectDimensinLevel.InitialiseControlState_Time(_DimensionUName, _HierarchyUName)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
                _dlgSelectDimensinLevel.ShowDialog(Me)
                ' The level is read only after an OK close; otherwise _HierarchyLevel stays
                ' Nothing.
                If _dlgSelectDimensinLevel.DialogOk Then
                    Dim _SelectedLevel As Level = _dlgSelectDimensinLevel.Level
                    _HierarchyLevel = _dlgSelectDimensinLevel.Level

                End If
                ' The dialog is closed and disposed after its Level has been read, since the value
                ' cannot be taken from it once disposed.
                _dlgSelectDimensinLevel.Close()
                _dlgSelectDimensinLevel.Dispose()
                _dlgSelectDimensinLevel = Nothing

            End If

            Return _HierarchyLevel
        Catch ex As Exception
            MessageBox.Show("Select Level - Designer", "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

#End Region

End Class
End Namespace
