' Defines the change codes and handler signatures that this dimension tree uses to tell the query
' designer what the user asked for, and builds the tree's KPI and inner-query parts.
' PrepareKPIMenus fills the add-to-measures submenu from a KPI. A click on one of its entries
' reaches OnAddKPI, which raises PropertyChanged with the chosen member. AddInnerQueryGroups tags
' a branch node with the cube's inner-query group collection and hangs group and query nodes under
' it, and the create-query and create-group handlers rely on those tags to recognise the selected
' node. Before opening their dialogs, both create handlers raise InnerQueryMdx so that a listener
' can supply the current MDX.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd
  Partial Public Class QueryDesignerDimensionSource
    Inherits DimensionAllSource

    ''' <summary>
    ''' MyData is ByRef, so a handler can hand a value back to the code that raised the
    ''' notification.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByVal MySender As QueryDesignerDimensionSource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)

    ''' <summary>
    ''' Codes 0 to 26 are fixed, and the six unnumbered members after OlapEdit take 27 to 32 in
    ''' order, from IsAddinChanging at 27 to ClearAllItems at 32. Every later name is an alias with
    ''' the same value as its target, so a handler testing InsertMemberOnRows also catches AddToRows
    ''' and OlapAddToRows, and turning a value back into text may give any of the names that share
    ''' it.
    ''' </summary>
    Public Enum PropertyEnum As Integer
      OlapAddToRows = 0
      OlapAddToColumns = 1
      OlapAddToFilter = 2
      OlapAddToData = 3
      OlapAddToMemberProperties = 4
      ItemSelected = 5
      Properties = 6
      StatusInfo = 7
      OlapClearRows = 8
      OlapClearColumns = 9
      OlapClearData = 10
      OlapClearFilter = 11
      OlapClearMemberProperties = 12
      OlapClearAll = 13
      ''' <summary>
      ''' Members placed after this line without a value follow on from 26, so adding one above
      ''' IsAddinChanging shifts every unnumbered code below it.
      ''' </summary>
      OlapViewKPIs = 14
      OlapAddMembersToRows = 15
      OlapAddMembersToColumns = 16
      OlapAddMembersToFilter = 17
      OlapImportMaster = 18
      OlapImportLocal = 19
      OlapExportLocal = 20
      OlapExportMaster = 21
      InnerQueryMdx = 22
      InnerQueryChanged = 23
      InnerQueryDelete = 24
      InnerQueryGroupDelete = 25
      OlapEdit = 26
        ' Further changes this source and the designer report, numbered on from OlapEdit.
        IsAddinChanging
        AlteredCalculatedMember
        QueryDesignerEditorInnerQuery
        AddToMeasuresDblClick
        SetDynamicTimeFunctions
        ClearAllItems
        ' The names the tree raises (first) and the designer's handler answers (second) for the
        ' members above.
        AddToRows = OlapAddToRows
        InsertMemberOnRows = OlapAddToRows
        AddToColumns = OlapAddToColumns
        InsertMemberOnColumns = OlapAddToColumns
        AddToFilters = OlapAddToFilter
        InsertFilterItem = OlapAddToFilter
        AddToMeasures = OlapAddToData
        InsertMeasureItem = OlapAddToData
        AddToMemberProperties = OlapAddToMemberProperties
        InsertMemberPropertyItem = OlapAddToMemberProperties
        MemberProperties = Properties
        ShowProperty = Properties
        RowsClear = OlapClearRows
        ClearRows = OlapClearRows
        ColumnsClear = OlapClearColumns
        ClearColumns = OlapClearColumns
        MeasuresClear = OlapClearData
        ClearMeasures = OlapClearData
        FilterClear = OlapClearFilter
        ClearCriteria = OlapClearFilter
        MemberPropertiesClear = OlapClearMemberProperties
        ClearMemberProperties = OlapClearMemberProperties
        KPI_ViewKPIs = OlapViewKPIs
        ShowKPIS = OlapViewKPIs
        AddMembersToRows = OlapAddMembersToRows
        DragDropOnRows = OlapAddMembersToRows
        AddMembersToColumns = OlapAddMembersToColumns
        DragDropOnColumns = OlapAddMembersToColumns
        AddMembersToFilter = OlapAddMembersToFilter
        DragDropOnFilters = OlapAddMembersToFilter
        GlobalMeasureToLocal = OlapExportLocal
        ExportToCatalog = OlapExportLocal
        GlobalMeasureToMaster = OlapExportMaster
        ExportToMasterCatalog = OlapExportMaster
        ShowInnerQuery = InnerQueryMdx
        ChangeInnerQuery = InnerQueryChanged
        NamedSet_DeleteItem = InnerQueryDelete
        DeleteInnerQuery = InnerQueryDelete
        NamedSetGroup_DeleteItem = InnerQueryGroupDelete
        DeleteInnerQueryGroup = InnerQueryGroupDelete
        ' The designer's clear commands name the data and filter areas these ways too.
        OlapClearMeasures = OlapClearData
        OlapClearFilters = OlapClearFilter
    End Enum

    ''' <summary>
    ''' Codes 0 to 7 are fixed, and the eight group members take 8 to 15 in declaration order, from
    ''' MasterCPMeasureGroup at 8 to NamedSetGroup at 15. The Info names are aliases sharing those
    ''' values; for example, LocalMeasuresInfo equals CPMeasureGroup, which is 12.
    ''' </summary>
    Public Enum PropertyImportLocal As Integer
      ImportLocalMember = 0
      ImportLocalMeasure = 1
      ImportLocalLocalSet = 2
      ImportLocalNamedSet = 3
      ImportMasterMember = 4
      ImportMasterMeasure = 5
      ImportMasterLocalSet = 6
      ImportMasterNamedSet = 7
        ' The groups the import menus report, read from the local or the master catalogue.
        MasterCPMeasureGroup
        MasterLocalCalculatedMembers
        MasterLocalCalculatedSets
        MasterNamedSetGroup
        CPMeasureGroup
        LocalCalculatedMembers
        LocalCalculatedSets
        NamedSetGroup
        ' The same groups under the names the application's query designer window handles them by.
        LocalMeasuresInfo = CPMeasureGroup
        LocalMembersInfo = LocalCalculatedMembers
        LocalSetsInfo = LocalCalculatedSets
        LocalNamedSetsInfo = NamedSetGroup
        MasterLocalMeasuresInfo = MasterCPMeasureGroup
        MasterLocalMembersInfo = MasterLocalCalculatedMembers
        MasterLocalSetsInfo = MasterLocalCalculatedSets
        MasterLocalNamedSetsInfo = MasterNamedSetGroup
    End Enum

    ''' <summary>
    ''' Works like PropertyChangeHandler but has two ByRef data slots, so one notification can carry
    ''' or return two values.
    ''' </summary>
    Public Delegate Sub PropertyImportLocalHandler(ByVal MySender As QueryDesignerDimensionSource, ByVal MyProperty As PropertyImportLocal, ByRef MyData1 As Object, ByRef MyData2 As Object)

    ''' <summary>
    ''' Rebuilds menuOlapAddToMeasures from MyKPI with one entry per KPI part found, in the order
    ''' All, Value, Goal, Status, Trend. Each entry is tagged with its KPIMember and routed to
    ''' OnAddKPI. An entry is greyed out when MySource's measure list already holds that member,
    ''' matched by ObjectID and UniqueName. Any exception is swallowed, which leaves whatever
    ''' entries were added before it.
    ''' </summary>
    Friend Sub PrepareKPIMenus(ByRef MySource As Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource, ByRef MyKPI As AdomdInterop.Server.KPI)
      Try
        ' Clearing and disabling first means that an early exit never leaves the previous KPI's
        ' entries showing.
        menuOlapAddToMeasures.DropDownItems.Clear()
        menuOlapAddToMeasures.Enabled = False

        ' With no KPI members the submenu is left empty and menuOlapAddToMeasures stays
        ' disabled.
        If MyKPI.KPIMembers Is Nothing Then Exit Sub
        If MyKPI.KPIMembers.Count <= 0 Then Exit Sub

        Dim MenuItem As ToolStripMenuItem
        If Not MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.All) Is Nothing Then
          MenuItem = New ToolStripMenuItem("All", Me.ImageList16Olap.Images(AdomdControlBase.OlapIcons16.KPI), AddressOf OnAddKPI)
          MenuItem.Tag = MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.All)
          menuOlapAddToMeasures.DropDownItems.Add(MenuItem)
          ' The item is added before Enabled is set, so it is listed even when disabled; for
          ' example, if the member is already a measure, the entry shows but cannot be clicked.
          MenuItem.Enabled = Not (MySource.MeasureDataSource.IsItemPresent(MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.All).ObjectID, MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.All).UniqueName))
        End If
        ' Title
        If menuOlapAddToMeasures.DropDownItems.Count > 0 Then menuOlapAddToMeasures.DropDownItems.Add(New ToolStripSeparator)
        ' Value Member
        If Not MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.ValueMember) Is Nothing Then
          MenuItem = New ToolStripMenuItem("Value", Me.ImageList16Olap.Images(AdomdControlBase.OlapIcons16.KPI), AddressOf OnAddKPI)
          MenuItem.Tag = MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.ValueMember)
          menuOlapAddToMeasures.DropDownItems.Add(MenuItem)
          MenuItem.Enabled = Not (MySource.MeasureDataSource.IsItemPresent(MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.ValueMember).ObjectID, MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.ValueMember).UniqueName))
        End If
        ' Goal Member
        If Not MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.GoalMember) Is Nothing Then
          MenuItem = New ToolStripMenuItem("Goal", Me.ImageList16Olap.Images(AdomdControlBase.OlapIcons16.KPI), AddressOf OnAddKPI)
          MenuItem.Tag = MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.GoalMember)
          menuOlapAddToMeasures.DropDownItems.Add(MenuItem)
          MenuItem.Enabled = Not (MySource.MeasureDataSource.IsItemPresent(MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.GoalMember).ObjectID, MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.GoalMember).UniqueName))
        End If
        ' Status Member
        If Not MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.StatusMember) Is Nothing Then
          MenuItem = New ToolStripMenuItem("Status", Me.ImageList16Olap.Images(AdomdControlBase.OlapIcons16.KPI), AddressOf OnAddKPI)
          MenuItem.Tag = MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.StatusMember)
          menuOlapAddToMeasures.DropDownItems.Add(MenuItem)
          MenuItem.Enabled = Not (MySource.MeasureDataSource.IsItemPresent(MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.StatusMember).ObjectID, MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.StatusMember).UniqueName))
        End If
        ' Trend Member
        If Not MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.TrendMember) Is Nothing Then
          MenuItem = New ToolStripMenuItem("Trend", Me.ImageList16Olap.Images(AdomdControlBase.OlapIcons16.KPI), AddressOf OnAddKPI)
          MenuItem.Tag = MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.TrendMember)
          menuOlapAddToMeasures.DropDownItems.Add(MenuItem)
          MenuItem.Enabled = Not (MySource.MeasureDataSource.IsItemPresent(MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.TrendMember).ObjectID, MyKPI.KPIMembers.ItembyOption(AdomdInterop.Server.KPIMember.CPOption.TrendMember).UniqueName))
        End If
        ' The menu is enabled when it has at least one entry. A single part without "All"
        ' gives one entry, which is enough.
        menuOlapAddToMeasures.Enabled = (menuOlapAddToMeasures.DropDownItems.Count > 0)

      Catch ex As Exception

      End Try
    End Sub

    ''' <summary>
    ''' Only a sender whose exact type is ToolStripMenuItem and whose Tag is exactly a KPIMember
    ''' gets through. That member is then raised as an OlapAddToData change, with the member as the
    ''' data.
    ''' </summary>
    Private Sub OnAddKPI(ByVal sender As Object, ByVal e As System.EventArgs)
      If sender Is Nothing Then
        ' Do Nothing
      ElseIf Not (sender.GetType Is GetType(ToolStripMenuItem)) Then
        Exit Sub
      Else
        Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = sender
        If MenuItem Is Nothing Then Exit Sub
        If MenuItem.Tag Is Nothing Then Exit Sub
        If Not MenuItem.Tag.GetType Is GetType(AdomdInterop.Server.KPIMember) Then Exit Sub
        RaiseEvent PropertyChanged(Me, PropertyEnum.OlapAddToData, MenuItem.Tag)
      End If
    End Sub

#Region "CubePlayer"

    ''' <summary>
    ''' Holds the form that owns this tree; IsCPParentBusy reads the form's results table through
    ''' it.
    ''' </summary>
    Public Property CPParentForm() As Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
      Get
        Return mvarCPParentForm
      End Get
      Set(ByVal Value As Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource)
        mvarCPParentForm = Value
      End Set
    End Property

    ''' <summary>
    ''' Returns True only when the parent form and its CubePlayerResultsTableSource are both set and
    ''' that source, cast to CubePlayerTableSource, reports IsQuery2000Busy. A missing form or
    ''' source, or a cast that throws, gives False.
    ''' </summary>
    Public ReadOnly Property IsCPParentBusy() As Boolean
      Get
        Try
          If Me.CPParentForm Is Nothing Then Exit Try
          If Me.CPParentForm.CubePlayerResultsTableSource Is Nothing Then Exit Try
          If CType(Me.CPParentForm.CubePlayerResultsTableSource, CubePlayerTableSource).IsQuery2000Busy Then Return True
        Catch ex As Exception

        End Try
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Sets MyNode's Tag to the cube's CPInnerQueryGroups collection, which is how
    ''' OnMenuCreateInnerQueryGroup recognises this node. Each group then gets a child node and each
    ''' of its queries a grandchild, and every node is tagged with its object. The Tag is set even
    ''' when the collection is Nothing, and then no children are added. With no query designer,
    ''' MyNode is left untouched.
    ''' </summary>
    Protected Overrides Sub AddInnerQueryGroups(ByRef MyNode As System.Windows.Forms.TreeNode)
      Try
        If mvarQueryDesigner Is Nothing Then Exit Sub
        MyNode.Tag = Me.Cube.CPInnerQueryGroups
        If Not Me.Cube.CPInnerQueryGroups Is Nothing Then
          If Me.Cube.CPInnerQueryGroups.Count > 0 Then
            For Each InnerQueryGroup As AdomdInterop.Server.CPInnerQueryGroup In Me.Cube.CPInnerQueryGroups
              Dim MyChildNode As System.Windows.Forms.TreeNode
              MyChildNode = New System.Windows.Forms.TreeNode(InnerQueryGroup.Name, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.InnerQueryGroup, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.InnerQueryGroup)
              MyChildNode.Tag = InnerQueryGroup
              MyNode.Nodes.Add(MyChildNode)

              If Not InnerQueryGroup.CPInnerQueries Is Nothing Then
                If InnerQueryGroup.CPInnerQueries.Count > 0 Then
                  For Each Query As AdomdInterop.Server.CPInnerQuery In InnerQueryGroup.CPInnerQueries
                    Dim MyQueryNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(Query.Name, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.InnerQuery, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.InnerQuery)
                    MyQueryNode.Tag = Query
                    MyChildNode.Nodes.Add(MyQueryNode)
                  Next
                End If
              End If

            Next
          End If
        End If
      Catch ex As Exception

      End Try
    End Sub

    ''' <summary>
    ''' Adds one node per query under a node tagged with exactly a CPInnerQueryGroup, which is the
    ''' tag AddInnerQueryGroups gives group nodes. Any other tag, or none, does nothing. Nodes are
    ''' appended without clearing MyNode first.
    ''' </summary>
    Protected Overrides Sub AddInnerQueries(ByRef MyNode As System.Windows.Forms.TreeNode)
      Try
        If MyNode.Tag Is Nothing Then Exit Sub
        If Not MyNode.Tag.GetType Is GetType(AdomdInterop.Server.CPInnerQueryGroup) Then Exit Sub
        Dim InnerQueryGroup As AdomdInterop.Server.CPInnerQueryGroup = MyNode.Tag

        If Not InnerQueryGroup.CPInnerQueries Is Nothing Then
          If InnerQueryGroup.CPInnerQueries.Count > 0 Then
            For Each Query As AdomdInterop.Server.CPInnerQuery In InnerQueryGroup.CPInnerQueries
              Dim MyQueryNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(Query.Name, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.InnerQuery, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.InnerQuery)
              MyQueryNode.Tag = Query
              MyNode.Nodes.Add(MyQueryNode)
            Next
          End If
        End If
      Catch ex As Exception

      End Try

    End Sub

    ''' <summary>
    ''' The selected node must be tagged with a CPInnerQueryGroup. With no selection or no tag, the
    ''' type check throws and the catch ends the handler quietly.
    ''' </summary>
    Private Sub OnMenuCreateInnerQuery(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCreateInnerQuery.Click
      Try
        If TreeViewControl.SelectedNode.Tag.GetType IsNot GetType(AdomdInterop.Server.CPInnerQueryGroup) Then Exit Sub

        Dim ParentNode As System.Windows.Forms.TreeNode = TreeViewControl.SelectedNode
        Dim MdxCommand As String = ""
        Dim MyData As Object = Nothing
        ' MyData goes ByRef, so a listener can fill it with the current MDX. Only a String is
        ' used; anything else keeps the empty command.
        RaiseEvent PropertyChanged(Me, PropertyEnum.InnerQueryMdx, MyData)
        If Not MyData Is Nothing AndAlso MyData.GetType Is GetType(String) Then MdxCommand = CType(MyData, String)

        Dim CPInnerQueryGroup As AdomdInterop.Server.CPInnerQueryGroup = ParentNode.Tag
        Dim CPInnerQuery As AdomdInterop.Server.CPInnerQuery = Nothing
        Dim MyDialog As Dialogs.MSOlap80.InteropAdomd.DialogInnerQueryEditor = New Dialogs.MSOlap80.InteropAdomd.DialogInnerQueryEditor(CPInnerQueryGroup)
        MyDialog.ImageList16 = ImageList16
        MyDialog.ImageList16Olap = ImageList16Olap
        MyDialog.InitialiseControlState()

        Dim MsgResults As String = ""
        ' With no MDX supplied, the editor starts from a bare skeleton: for a cube named Sales,
        ' this is SELECT, a blank line, then FROM [Sales]. Otherwise MsgResults is still empty and
        ' the supplied text goes through unchanged.
        If MdxCommand Is Nothing Or MdxCommand = "" Then
          MsgResults &= "SELECT" & ControlChars.CrLf
          MsgResults &= ControlChars.CrLf
          MsgResults &= "FROM [" & mvarCube.Name & "]"
          MdxCommand = MsgResults
        Else
          MdxCommand = MsgResults & MdxCommand
        End If

        MyDialog.MdxCommand = MdxCommand
        ' ShowDialog is modal, so the results are read only after the user closes the editor.
        ' Unless DialogOk reports True, CPInnerQuery stays Nothing and the tree is left alone.
        MyDialog.ShowDialog()
        Dim InnerQueryReplaced As Boolean
        If Not MyDialog Is Nothing AndAlso MyDialog.DialogOk() Then
          CPInnerQuery = MyDialog.CPInnerQuery
          InnerQueryReplaced = MyDialog.InnerQueryReplaced
        End If
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing

        If Not CPInnerQuery Is Nothing Then
          ' Add InnerQuery to the Tree
          If Not InnerQueryReplaced Then
            Dim MyChildNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(CPInnerQuery.Name, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.InnerQuery, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.InnerQuery)
            MyChildNode.Tag = CPInnerQuery
            ParentNode.Nodes.Add(MyChildNode)
            SelectNode(ParentNode, MyChildNode.Text)
            MyChildNode.EnsureVisible()
          Else
            ' Raise Event to refresh Query Editor if required
            RaiseEvent PropertyChanged(Me, PropertyEnum.InnerQueryChanged, CPInnerQuery)
          End If
        End If
      Catch ex As Exception

      End Try
    End Sub

    ''' <summary>
    ''' The selected node must carry the CPInnerQueryGroups collection that AddInnerQueryGroups puts
    ''' on the branch root. The group dialog works on the whole cube, and the new group's name is
    ''' then passed to SelectNode under the parent.
    ''' </summary>
    Private Sub OnMenuCreateInnerQueryGroup(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCreateInnerQueryGroup.Click
      Try
        If TreeViewControl.SelectedNode.Tag.GetType IsNot GetType(AdomdInterop.Server.CPInnerQueryGroups) Then Exit Sub

        Dim ParentNode As System.Windows.Forms.TreeNode = TreeViewControl.SelectedNode
        Dim MdxCommand As String = ""
        Dim MyData As Object = Nothing
        RaiseEvent PropertyChanged(Me, PropertyEnum.InnerQueryMdx, MyData)
        If Not MyData Is Nothing AndAlso MyData.GetType Is GetType(String) Then MdxCommand = CType(MyData, String)

        Dim CPInnerQueryGroups As AdomdInterop.Server.CPInnerQueryGroups = ParentNode.Tag
        Dim CPInnerQueryGroup As AdomdInterop.Server.CPInnerQueryGroup = Nothing
        Dim MyDialog As Dialogs.MSOlap80.InteropAdomd.DialogInnerQueryGroup = New Dialogs.MSOlap80.InteropAdomd.DialogInnerQueryGroup(Me.Cube)
        MyDialog.ImageList16 = ImageList16
        MyDialog.ImageList16Olap = ImageList16Olap
        MyDialog.SetButtonIcons()

        MyDialog.ShowDialog()
        ' Reads the parent back from the tree's selection after the modal dialog closes, so the
        ' final SelectNode starts from that node.
        SelectNode(TreeViewControl.SelectedNode, ParentNode.Text)
        ParentNode = TreeViewControl.SelectedNode
        If Not MyDialog Is Nothing AndAlso MyDialog.DialogOk() Then
          CPInnerQueryGroup = MyDialog.CPInnerQueryGroup
        End If
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing

        SelectNode(ParentNode, CPInnerQueryGroup.Name)
      Catch ex As Exception

      End Try
    End Sub
#End Region

    ''' <summary>
    ''' The first two entries of menuSort act as a pair of exclusive choices: the clicked one is
    ''' checked and the other is cleared, and the first entry sorts the whole tree with
    ''' TreeView.Sort. Every clicked item must be a ToolStripMenuItem, because DirectCast throws on
    ''' anything else and nothing here catches it.
    ''' </summary>
    Private Sub menuSort_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles menuSort.DropDownItemClicked
      DirectCast(e.ClickedItem, ToolStripMenuItem).Checked = True
      If e.ClickedItem Is menuSort.DropDownItems(0) Then
        DirectCast(menuSort.DropDownItems(1), ToolStripMenuItem).Checked = False
        TreeViewControl.Sort()
      Else
        DirectCast(menuSort.DropDownItems(0), ToolStripMenuItem).Checked = False
        If Me.mvarDisplayMode = AdomdControlBase.DimensionSource.DisplayModeEnum.Ordinal Then
        End If
      End If
    End Sub

  End Class
End Namespace
