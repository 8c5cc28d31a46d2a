' Builds the member-property list for the query designer and lets the user inspect, pick, copy or
' drag its entries. ArrangeMemberProperties clears the list view and refills it from the row and
' column items it is given. For each item it walks the levels of the hierarchy the item belongs to
' and wraps each new level property in a ParserMemberProperty that records its axis.
' GetMemberGroup files these under one group per parent-child hierarchy or per ordinary level, and
' CheckItemExists or CheckItemExists_ParentChilde keeps a property from being listed twice. The
' list view is the shared state: ParserMemberProperties, DataItems, the tooltip, mouse, drag and
' clipboard handlers all read the ParserMemberProperty objects held in item tags, and selections
' are reported through the PropertyChanged event.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerMemberPropertySource

    Inherits MSOlap80.AdomdControlBase.MemberPropertySource

    ''' <summary>
    ''' Kinds of change passed as MyProperty to PropertyChanged. As an Integer enum the members take
    ''' the values 0 to 6 in declaration order, so inserting a member renumbers every member after
    ''' it, and any code that stored the numbers would then read the wrong kind. Within this class
    ''' the event is raised only with ItemSelected, from the mouse-down handler.
    ''' </summary>
    Public Enum PropertyEnum As Integer
        AddToMemberProperties
        ItemSelected
        Properties
        StatusInfo
        ' Further changes this source reports, numbered on from StatusInfo.
        DragDropOnRows
        SelectPopupMenu
        ShowProperty
    End Enum

    ''' <summary>
    ''' InitializeComponent runs first so that the designer-created controls, ListViewControl among
    ''' them, exist before any other member touches them. The caller form is kept for the
    ''' right-click menu lookup in OnListViewMouseUp. A default Tooltips object is created here, so
    ''' the lazy creation in OnListViewMouseMove runs only if mvarTooltip is later set to Nothing.
    ''' CPParentForm is not set by the constructor and stays Nothing until a host assigns it.
    ''' </summary>
    Public Sub New(ByRef MyCaller As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource, ByRef MyQueryDesigner As AdomdInterop.Solutions.QueryDesigner)
        InitializeComponent()
        mvarQueryDesigner = MyQueryDesigner
        mvarCaller = MyCaller

        mvarTooltip = New GarroTix.Common.Tooltips
    End Sub

    ''' <summary>
    ''' Reports whether any list item already carries a property with the given key, and looks at
    ''' three tag types. LevelProperty and MemberProperty tags are compared by UniqueName. A
    ''' ParserMemberProperty tag is compared by a key rebuilt as HierarchyUniqueName, then .[, the
    ''' Name, then ]. For HierarchyUniqueName [Employee].[Employees] and Name Title that key is
    ''' [Employee].[Employees].[Title], the same shape ArrangeMemberProperties builds for
    ''' parent-child hierarchies. String.Equals here is ordinal and case-sensitive, so [title] would
    ''' not match [Title]. Tags of any other type never match.
    ''' </summary>
    Private Function CheckItemExists(ByVal MyKey As String) As Boolean
        ' With an empty list there is nothing to compare against, so the first property of each
        ' rebuild is accepted without a scan.
        If Me.ListViewControl.Items.Count = 0 Then Return False
        Dim ItemKey As String = ""
        For Each MyItem As ListViewItem In Me.ListViewControl.Items
            ItemKey = ""
            ' Select Case True runs the first Case whose test is true. Each test compares exact
            ' runtime types with Is, so an object of a type derived from one of these matches none
            ' of the Cases and counts as no match.
            Select Case True
                Case MyItem.Tag.GetType Is GetType(AdomdInterop.Server.LevelProperty)
                    If DirectCast(MyItem.Tag, AdomdInterop.Server.LevelProperty).UniqueName.Equals(MyKey) Then Return True

                Case MyItem.Tag.GetType Is GetType(AdomdInterop.Server.MemberProperty)
                    If DirectCast(MyItem.Tag, AdomdInterop.Server.MemberProperty).UniqueName.Equals(MyKey) Then Return True

                Case MyItem.Tag.GetType Is GetType(AdomdInterop.Parser.ParserMemberProperty)
                    ' The key is rebuilt from the stored parts rather than read from a single
                    ' field, so it only matches when callers join the same parts in the same order
                    ' with the same brackets.
                    ItemKey = DirectCast(MyItem.Tag, AdomdInterop.Parser.ParserMemberProperty).HierarchyUniqueName & ".[" & DirectCast(MyItem.Tag, AdomdInterop.Parser.ParserMemberProperty).Name & "]"
                    If ItemKey.Equals(MyKey) Then Return True
            End Select
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same scan as CheckItemExists, except that a ParserMemberProperty tag is matched on its
    ''' PropertyUniqueName instead of a rebuilt key. ArrangeMemberProperties calls it with
    ''' LevelProperty.UniqueName for hierarchies that are not parent-child. Duplicates are therefore
    ''' caught only while a parser property's PropertyUniqueName equals the UniqueName of the level
    ''' property it was built from. An empty list returns False at once.
    ''' </summary>
    Private Function CheckItemExists_ParentChilde(ByVal MyKey As String) As Boolean
        If Me.ListViewControl.Items.Count = 0 Then Return False
        For Each MyItem As ListViewItem In Me.ListViewControl.Items
            Select Case True
                Case MyItem.Tag.GetType Is GetType(AdomdInterop.Server.LevelProperty)
                    If DirectCast(MyItem.Tag, AdomdInterop.Server.LevelProperty).UniqueName.Equals(MyKey) Then Return True

                Case MyItem.Tag.GetType Is GetType(AdomdInterop.Server.MemberProperty)
                    If DirectCast(MyItem.Tag, AdomdInterop.Server.MemberProperty).UniqueName.Equals(MyKey) Then Return True

                Case MyItem.Tag.GetType Is GetType(AdomdInterop.Parser.ParserMemberProperty)
                    If DirectCast(MyItem.Tag, AdomdInterop.Parser.ParserMemberProperty).PropertyUniqueName.Equals(MyKey) Then Return True
            End Select
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns True when some listed ParserMemberProperty belongs to the same level, dimension and
    ''' hierarchy as the given member. All three unique names must match exactly, and one such
    ''' property is enough. Items without a tag, or with a tag of another type, are passed over. The
    ''' member is only read, even though it is passed ByRef.
    ''' </summary>
    Private Function CheckMemberPropertiesExtracted(ByRef MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) As Boolean
        If Me.ListViewControl.Items.Count = 0 Then Return False ' No items in the list view so operate immediately
        Dim MyMemberProperty As Parser.ParserMemberProperty

        For Each MyListItem As ListViewItem In Me.ListViewControl.Items
            ' The Nothing test comes first, and AndAlso stops there, so an untagged item never
            ' reaches Tag.GetType.
            If Not MyListItem.Tag Is Nothing AndAlso MyListItem.Tag.GetType Is GetType(Parser.ParserMemberProperty) Then
                ' Get the Parser Member Property details
                MyMemberProperty = DirectCast(MyListItem.Tag, Parser.ParserMemberProperty)

                ' Compare access
                If MyMember.Level.UniqueName.Equals(MyMemberProperty.LevelUniqueName) AndAlso MyMember.DimensionUniqueName.Equals(MyMemberProperty.DimensionUniqueName) AndAlso MyMember.HierarchyUniqueName.Equals(MyMemberProperty.HierarchyUniqueName) Then
                    ' Returns at the first match; properties later in the list are not examined.
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Finds or creates the list view group for an axis and a header. The lookup key joins the axis
    ''' text and the header with a dot: with axis text Rows and header Sales - Date.Year, the key is
    ''' Rows.Sales - Date.Year. Repeat calls with equal arguments return the one existing group,
    ''' which is how the levels of a parent-child hierarchy come to share a group.
    ''' </summary>
    Private Function GetMemberGroup(ByVal axisIX As String, ByVal name As String) As ListViewGroup
        Dim grp As ListViewGroup = Nothing
        Dim grpKey As String = String.Format("{0}.{1}", axisIX, name)

        'find group
        For Each g As ListViewGroup In Me.ListViewControl.Groups
            ' Only the stored key is compared, never the header, so two groups with the same
            ' header but different axis text stay separate. Every group needs its Tag set for this
            ' comparison. That holds because ArrangeMemberProperties clears the groups, and this
            ' method is the only place shown that adds them.
            If grpKey = g.Tag.ToString Then

                grp = g

                ' Keys are added only when no group has them, so the first match is the only one.
                Exit For
            End If
        Next

        'add it if it doesn't exist
        If grp Is Nothing Then
            ' Groups.Add takes the key and the header text; name becomes the visible header and
            ' grp now refers to the new group.
            grp = Me.ListViewControl.Groups.Add(grpKey, name)
            ' The key is stored again in Tag, because the search loop above compares Tag and not
            ' the group's Name.
            grp.Tag = grpKey
        End If

        ' Never Nothing: either the group found or the one just added.
        Return grp
        
    End Function

#Region "Dock Panel Interface"

    ''' <summary>
    ''' Rebuilds the list from the items placed on rows and columns and returns how many property
    ''' items it now holds. Each item is handled by the exact type of its Tag. Hierarchies, levels,
    ''' members, parent-child members and levels, local calculated sets, named sets, time members
    ''' and range members all lead to hierarchies whose levels are walked; tags of any other type
    ''' add nothing. Rows are processed before columns, and the duplicate checks compare names, not
    ''' axes. So a property reachable from both axes, once recognised as a duplicate, is listed
    ''' once, under the rows group with AxisIndex Rows.
    ''' </summary>
    Public Function ArrangeMemberProperties(ByRef MyRowItems As ListView.ListViewItemCollection, ByRef MyColumnItems As ListView.ListViewItemCollection) As Integer
        ' Clearing both items and groups makes every call a full rebuild. It also empties the
        ' group collection that GetMemberGroup searches, so every group present afterwards was
        ' added by this call with its Tag set.
        Me.ListViewControl.Items.Clear()
        Me.ListViewControl.Groups.Clear()

        ' With both inputs Nothing the list stays empty and 0 is returned. If only one is Nothing,
        ' the other is still processed below.
        If MyRowItems Is Nothing AndAlso MyColumnItems Is Nothing Then Return 0

        ' Set only in the Heirarchy and Level row cases and in the Heirarchy column case, and read
        ' only inside those same cases right after being set, so a value left over from an earlier
        ' item is never used.
        Dim IsParentChild As Boolean = False

        'process rows
        If Not MyRowItems Is Nothing AndAlso MyRowItems.Count > 0 Then
            ' Holds the group for the level being processed. It is reassigned from GetMemberGroup
            ' before each level's items are added, so an item never lands in the previous level's
            ' group.
            Dim newGrp As ListViewGroup
            ' Each row item contributes properties from every level of the hierarchy it refers to,
            ' not only from the selected level or member.
            For Each nd As ListViewItem In MyRowItems
                Select Case True
                    ' A whole hierarchy on rows: each level with a non-empty LevelProperties
                    ' collection adds the properties not yet listed.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                        ' Hierarchy Selected
                        Dim TextValue As String = ""
                        ' Read once per hierarchy, because every level walked below belongs to
                        ' this same hierarchy.
                        IsParentChild = DirectCast(nd.Tag, AdomdInterop.Server.Heirarchy).IsParentChildHierarchy
                        
                        ' Capture all property names from the hierarchry in question
                        For Each MyLevel As AdomdInterop.Server.Level In DirectCast(nd.Tag, AdomdInterop.Server.Heirarchy).Levels
                            ' A level whose LevelProperties is Nothing is skipped here. A
                            ' collection with Count 0 is filtered by the Count test inside each
                            ' branch, so neither case creates an empty group.
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                ' Parent-child hierarchies get one group named from the hierarchy
                                ' caption, shared by all their levels, and use the rebuilt-key
                                ' check. Other hierarchies get one group per level, named from the
                                ' level name, and use the unique-name check. For a parent-child
                                ' hierarchy named Employees with caption Employees, every level
                                ' maps to the row label followed by - Employees.Employees, and so
                                ' to a single group.
                                If IsParentChild Then
                                    'create parent-child property objects

                                    If lp.Count > 0 Then
                    
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Heirarchy.Caption))

                                        ' Parser Member Properties
                                        Dim pmp As AdomdInterop.Parser.ParserMemberProperty
                                        Dim nli As ListViewItem

                                        ' Here a property that is already listed is skipped on its
                                        ' own, and the loop goes on to the level's next property.
                                        ' The member, set and parent-child cases further down end
                                        ' the loop at the first listed property instead.
                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then
                                                ' Each list entry gets a new ParserMemberProperty
                                                ' built from the level property. The tag holds the
                                                ' parser object, not the server LevelProperty.
                                                pmp = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                ' The axis is stored on the property itself, so code
                                                ' reading ParserMemberProperties or drag data learns
                                                ' the axis from the object rather than from its
                                                ' group.
                                                pmp.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                ' An index into the small image list that
                                                ' InitialiseControlState assigns from ImageList16.
                                                ' Every property item created in this method uses
                                                ' this same index.
                                                nli.ImageIndex = 30
                                                ' DisplayName is the visible caption. The tooltip
                                                ' shows ShortToolTip instead, so the two can differ.
                                                nli.Text = pmp.DisplayName
                                                ' The tag must be exactly a ParserMemberProperty.
                                                ' The duplicate checks, ParserMemberProperties, the
                                                ' tooltip, mouse-down selection and dragging all
                                                ' test for that exact type.
                                                nli.Tag = pmp
                                                ' Added at once, so the duplicate check for the next
                                                ' property of this or any later level already sees
                                                ' it.
                                                Me.ListViewControl.Items.Add(nli)
                                            End If
                                        Next
                                    End If

                                Else
                                    'create property objects for other hierarchies types

                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        ' Parser Member Properties
                                        Dim pmp As AdomdInterop.Parser.ParserMemberProperty
                                        Dim nli As ListViewItem

                                        ' For ordinary hierarchies the duplicate test uses the
                                        ' level property's UniqueName. An existing
                                        ' ParserMemberProperty matches on its PropertyUniqueName,
                                        ' and an existing LevelProperty or MemberProperty tag
                                        ' matches on its UniqueName.
                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                pmp = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                ' Rows axis here as well; only the group header and
                                                ' the duplicate test differ from the parent-child
                                                ' branch above.
                                                pmp.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = pmp.DisplayName
                                                nli.Tag = pmp
                                                Me.ListViewControl.Items.Add(nli)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next

                    ' A level on rows lists the properties of every level in its hierarchy, not
                    ' just its own, because the loop below runs over Heirarchy.Levels.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                        ' Level Selected
                        Dim TextValue As String = ""
                        ' Taken from the selected level's hierarchy, which is the hierarchy whose
                        ' levels are walked next.
                        IsParentChild = DirectCast(nd.Tag, AdomdInterop.Server.Level).Heirarchy.IsParentChildHierarchy
                        For Each MyLevel As AdomdInterop.Server.Level In DirectCast(nd.Tag, AdomdInterop.Server.Level).Heirarchy.Levels 'this level defines teh hierarchy that is tested
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                If IsParentChild Then
                                    ' No group is requested for a level without properties, so no
                                    ' empty header is created for it.
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Heirarchy.Caption))

                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        ' Listed properties are skipped one at a time, as in the
                                        ' hierarchy case. Two levels of the same hierarchy placed
                                        ' on rows walk the same levels, so the second adds
                                        ' nothing. In a parent-child hierarchy the key is
                                        ' hierarchy plus property name, so a name that appears on
                                        ' several levels is listed once, from the first level that
                                        ' has it.
                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            End If
                                        Next
                                    End If
                                Else
                                    ' Ordinary hierarchy: the header carries the level name. A
                                    ' Date hierarchy with levels Year and Month gives two groups,
                                    ' headed by the row label followed by - Date.Year and by -
                                    ' Date.Month.
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        ' Checked against the unique name rather than the rebuilt
                                        ' key, so the bracketed key format of the parent-child
                                        ' branch plays no part here.
                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                ' A level property with the same unique name met
                                                ' later in the walk, from another row item, is
                                                ' caught by the check above, because this one is
                                                ' added to the list at once.
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md
                                                Me.ListViewControl.Items.Add(nli)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next

                    ' A member on rows: as with levels, all levels of the member's hierarchy are
                    ' walked. The parent-child test is made per level from MyLevel.Heirarchy
                    ' rather than from the IsParentChild flag.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                        ' Member Selected

                        Dim mlv As AdomdInterop.Server.Level = DirectCast(nd.Tag, AdomdInterop.Server.Member).Level
                        For Each MyLevel As AdomdInterop.Server.Level In DirectCast(nd.Tag, AdomdInterop.Server.Member).Heirarchy.Levels
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                'is this level a child?
                                If MyLevel.Heirarchy.IsParentChildHierarchy Then
                                    'parent/child level
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                ' The property is created only after the key check,
                                                ' so a duplicate never produces an unused parser
                                                ' object.
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)

                                            Else
                                                ' Unlike the hierarchy and level cases, the first
                                                ' property found already listed ends this level's
                                                ' loop. If a level has properties A, B and C and
                                                ' only B is listed, A is added, the loop stops at B,
                                                ' and C is not added even though it is absent.
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    'normal level
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                ' The same early stop for ordinary levels: after the
                                                ' first listed property, no later property of this
                                                ' level is examined, though the next level is still
                                                ' walked.
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                        Next

                    ' A parent-child member on rows. Its hierarchy comes from the member's own
                    ' Heirarchy property and decides both which levels are walked and how all of
                    ' them are grouped.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                        ' Parent Child Member Selected

                        Dim mlv As AdomdInterop.Server.CPMember = DirectCast(nd.Tag, AdomdInterop.Server.CPMember)

                        Dim hh As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = mlv.Heirarchy
                        ' Continue For here continues the outer loop over row items, so a member
                        ' without a hierarchy contributes nothing and the next item is processed.
                        If hh Is Nothing Then Continue For

                        For Each MyLevel As AdomdInterop.Server.Level In hh.Levels
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                'is this level a child?
                                If hh.IsParentChildHierarchy Then
                                    'parent/child level
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                ' This ends only the scan of this level; the outer
                                                ' loop still moves on to the next level of the
                                                ' hierarchy.
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    'normal level
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                        Next

                    ' A parent-child level on rows follows the same path as a parent-child member:
                    ' the level's hierarchy is fetched once and reused for every level test.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
                        ' Parent Child Level Selected
                        Dim mlv As AdomdInterop.Server.CPLevel = DirectCast(nd.Tag, AdomdInterop.Server.CPLevel)
                        Dim hh As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = mlv.Heirarchy
                        ' A level with no hierarchy is passed over, and the next row item is
                        ' processed.
                        If hh Is Nothing Then Continue For

                        For Each MyLevel As AdomdInterop.Server.Level In hh.Levels
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                'is this level a child?
                                If hh.IsParentChildHierarchy Then
                                    'parent/child level
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                ' Built and tagged with the Rows axis exactly as in
                                                ' the member case. Items from a member and a level
                                                ' of the same hierarchy therefore get the same group
                                                ' key and land in one shared group.
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    'normal level
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                        Next

                    ' A local calculated set on rows contributes the levels of the one hierarchy
                    ' its Heirarchy property returns.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                        For Each MyLevel As AdomdInterop.Server.Level In DirectCast(nd.Tag, AdomdInterop.Server.LocalCalculatedSet).Heirarchy.Levels
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                ' Parent-child status is read from each level's own hierarchy.
                                ' Because all levels here come from the set's hierarchy, every
                                ' level takes the same branch.
                                If MyLevel.Heirarchy.IsParentChildHierarchy Then

                                    If lp.Count > 0 Then

                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md


                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)

                                            Else
                                                ' The early stop applies here too: a set whose
                                                ' hierarchy was already expanded by an earlier row
                                                ' item adds nothing more from that level once its
                                                ' first property is found listed.
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    'normal level

                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next

                    ' A named set can span several hierarchies. Each is walked in turn with the
                    ' same per-level grouping and duplicate rules as the other cases.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                        ' Named Set Selected
                        Dim TextValue As String = ""
                        Dim ms As AdomdInterop.Server.NamedSet = DirectCast(nd.Tag, AdomdInterop.Server.NamedSet)

                        Dim mhh As System.Collections.ArrayList
                        ' The hierarchies are first copied into an ArrayList inside a Try. If
                        ' reading Heirarchies fails partway, the exception is swallowed and the
                        ' hierarchies copied so far are still processed. A failure before the
                        ' first copy leaves the list empty, and the set adds nothing.
                        Try
                            mhh = New System.Collections.ArrayList
                            For i As Integer = 0 To ms.Heirarchies.Count - 1
                                mhh.Add(ms.Heirarchies(i))
                            Next
                        Catch ex As Exception

                        End Try

                        ' Runs from 0 to Count - 1, so an empty list skips the loop entirely.
                        For y As Integer = 0 To mhh.Count - 1
                            ' DirectCast requires every copied entry to be a Heirarchy.
                            Dim mh As AdomdInterop.Server.Heirarchy = DirectCast(mhh(y), AdomdInterop.Server.Heirarchy)
                            For Each MyLevel As AdomdInterop.Server.Level In mh.Levels

                                If Not MyLevel.LevelProperties Is Nothing Then

                                    Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                    If MyLevel.Heirarchy.IsParentChildHierarchy Then

                                        If lp.Count > 0 Then

                                            'create group, use hierarchy caption
                                            newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                    String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                            'add items to the group
                                            Dim nli As ListViewItem
                                            Dim md As AdomdInterop.Parser.ParserMemberProperty

                                            ' Within one named set, hierarchies processed later
                                            ' find earlier properties already listed. Here that
                                            ' ends the level's loop at the first one found.
                                            For Each mp As AdomdInterop.Server.LevelProperty In lp
                                                ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                                If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                    md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                    md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                    'create a listviewitem for the property
                                                    nli = New System.Windows.Forms.ListViewItem
                                                    nli.Group = newGrp
                                                    nli.ImageIndex = 30
                                                    nli.Text = md.DisplayName
                                                    nli.Tag = md


                                                    'add the item to list in order to show it
                                                    Me.ListViewControl.Items.Add(nli)
                                                Else
                                                    ' The property is already in the List
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    Else
                                        'normal level
                                        If lp.Count > 0 Then
                                            'create group
                                            newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                    String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Name))

                                            'add items to the group
                                            Dim nli As ListViewItem
                                            Dim md As AdomdInterop.Parser.ParserMemberProperty

                                            For Each mp As AdomdInterop.Server.LevelProperty In lp
                                                ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                                If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                    md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                    ' Rows axis, so a named set that also sits on
                                                    ' columns keeps these properties under the rows.
                                                    md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                    'create a listviewitem for the property
                                                    nli = New System.Windows.Forms.ListViewItem
                                                    nli.Group = newGrp
                                                    nli.ImageIndex = 30
                                                    nli.Text = md.DisplayName
                                                    nli.Tag = md

                                                    'add the item to list in order to show it
                                                    Me.ListViewControl.Items.Add(nli)
                                                Else
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                        Next

                    ' Properties found here use the Rows axis and the row caption in their
                    ' group key.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                        ' Member Selected

                        Dim mlv As AdomdInterop.Server.TimeMember = DirectCast(nd.Tag, AdomdInterop.Server.TimeMember)
                        ' The time member's hierarchy supplies every level walked. The grouping
                        ' and duplicate rules are those of the plain member case, including the
                        ' early stop.
                        Dim hh As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = mlv.Heirarchy
                        For Each MyLevel As AdomdInterop.Server.Level In hh.Levels
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                'is this level a child?
                                If MyLevel.Heirarchy.IsParentChildHierarchy Then
                                    'parent/child level
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                ' Ends the scan for this level only, leaving the
                                                ' remaining levels of the time hierarchy to be
                                                ' walked.
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    'normal level
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                        Next

                    ' A range member on rows is treated like a time member: all levels of its
                    ' hierarchy, grouped by hierarchy caption when parent-child and by level name
                    ' otherwise.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                        ' Member Range Member Selected

                        Dim mlv As AdomdInterop.Server.RangeMember = DirectCast(nd.Tag, AdomdInterop.Server.RangeMember)

                        Dim hh As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = mlv.Heirarchy

                        For Each MyLevel As AdomdInterop.Server.Level In hh.Levels
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                'is this level a child?
                                If MyLevel.Heirarchy.IsParentChildHierarchy Then
                                    'parent/child level
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                ' As in the other member cases, the first listed
                                                ' property ends this level's loop.
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    'normal level
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Rows.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Rows

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                        Next
                End Select
            Next
        End If

        'process columns
        If Not MyColumnItems Is Nothing AndAlso MyColumnItems.Count > 0 Then
            ' Column processing repeats the row cases with two differences: the column label and
            ' the Columns axis text go into each group header and key, and AxisIndex is set to
            ' Columns. Groups created for rows are never reused here, because the keys differ.
            Dim newGrp As ListViewGroup
            ' Runs after every row item, so any property already listed from the rows is skipped
            ' here and keeps its Rows axis.
            For Each nd As ListViewItem In MyColumnItems
                Select Case True
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                        Dim TextValue As String = ""
                        ' Reassigned for this column hierarchy, overwriting whatever the row pass
                        ' left in the flag.
                        IsParentChild = DirectCast(nd.Tag, AdomdInterop.Server.Heirarchy).IsParentChildHierarchy
                        For Each MyLevel As AdomdInterop.Server.Level In DirectCast(nd.Tag, AdomdInterop.Server.Heirarchy).Levels

                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                If IsParentChild Then
                                    If lp.Count > 0 Then

                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Heirarchy.Caption))

                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        ' Listed properties are skipped one at a time without
                                        ' ending the loop, as in the row hierarchy case.
                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                ' Code reading ParserMemberProperties or drag data
                                                ' takes the property's axis from this value, not
                                                ' from the group.
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md


                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            End If
                                        Next
                                    End If
                                Else
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md


                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next

                    ' A level on columns walks all levels of its hierarchy. Here the parent-child
                    ' test is made directly on the selected level's hierarchy instead of through
                    ' IsParentChild.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                        For Each MyLevel As AdomdInterop.Server.Level In DirectCast(nd.Tag, AdomdInterop.Server.Level).Heirarchy.Levels 'this level defines teh hierarchy that is tested
                            If Not MyLevel.LevelProperties Is Nothing Then
                                
                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties
                                ' Evaluated for each level walked, but always on the same
                                ' hierarchy, so every level takes the same branch.
                                If DirectCast(nd.Tag, AdomdInterop.Server.Level).Heirarchy.IsParentChildHierarchy Then
                                    ' The group is requested before the duplicate checks. If a
                                    ' column level belongs to a hierarchy already expanded on the
                                    ' rows, every property is found listed and no item is added,
                                    ' yet the column group is still added to Groups with no items.
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Heirarchy.Caption))

                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)

                                            End If
                                        Next
                                    End If
                                Else
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                ' Columns axis with the unique-name check, matching
                                                ' the ordinary-level branch of the column hierarchy
                                                ' case.
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md


                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next

                    ' A member on columns. mlv is taken from the member's level, but the walk
                    ' below covers all levels of the member's hierarchy.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                        Dim mlv As AdomdInterop.Server.Level = DirectCast(nd.Tag, AdomdInterop.Server.Member).Level
                        For Each MyLevel As AdomdInterop.Server.Level In DirectCast(nd.Tag, AdomdInterop.Server.Member).Heirarchy.Levels
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                'is this level a child?
                                If MyLevel.Heirarchy.IsParentChildHierarchy Then
                                    'parent/child level
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                ' Stops this level's loop at the first listed
                                                ' property, as the member case does on rows.
                                                Exit For
                                            End If
                                        Next
                                    End If

                                Else
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                        Next

                    ' A parent-child member on columns; its hierarchy decides the grouping for
                    ' every level walked.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                        Dim mlv As AdomdInterop.Server.CPMember = DirectCast(nd.Tag, AdomdInterop.Server.CPMember)
                        Dim hh As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = mlv.Heirarchy
                        ' Continues with the next column item when the member has no hierarchy.
                        If hh Is Nothing Then Continue For

                        For Each MyLevel As AdomdInterop.Server.Level In hh.Levels
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                'is this level a child?
                                If hh.IsParentChildHierarchy Then
                                    'parent/child level
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                ' Only this level's loop ends; the next level of the
                                                ' hierarchy is still examined.
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    'normal level
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                        Next

                    ' A parent-child level on columns, handled like the parent-child member case
                    ' above.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
                        Dim mlv As AdomdInterop.Server.CPLevel = DirectCast(nd.Tag, AdomdInterop.Server.CPLevel)
                        Dim hh As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = mlv.Heirarchy
                        ' Continue For skips this selected level when it has no hierarchy. Its
                        ' properties are keyed with the Columns axis and grouped under the column
                        ' caption.
                        If hh Is Nothing Then Continue For

                        For Each MyLevel As AdomdInterop.Server.Level In hh.Levels
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                'is this level a child?
                                If hh.IsParentChildHierarchy Then
                                    'parent/child level
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    'normal level
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                        Next

                    ' A local calculated set on columns: the levels of its single hierarchy, with
                    ' the early stop on the first listed property.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                        For Each MyLevel As AdomdInterop.Server.Level In DirectCast(nd.Tag, AdomdInterop.Server.LocalCalculatedSet).Heirarchy.Levels

                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                If MyLevel.Heirarchy.IsParentChildHierarchy Then

                                    If lp.Count > 0 Then

                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    'normal level
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next

                    ' A named set on columns: its hierarchies are copied as on rows, and then each
                    ' one that is not Nothing is walked.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                        Dim TextValue As String = ""
                        Dim ms As AdomdInterop.Server.NamedSet = DirectCast(nd.Tag, AdomdInterop.Server.NamedSet)
                        Dim mhh As System.Collections.ArrayList
                        ' As on rows, a failure while reading Heirarchies is swallowed, and
                        ' whatever was copied before it is still used.
                        Try
                            mhh = New System.Collections.ArrayList
                            For i As Integer = 0 To ms.Heirarchies.Count - 1
                                mhh.Add(ms.Heirarchies(i))
                            Next
                        Catch ex As Exception

                        End Try

                        ' mhh is assigned as the first statement of the Try, so this test matters
                        ' only if creating the ArrayList failed. Continue For then moves to the
                        ' next column item.
                        If mhh Is Nothing Then Continue For
                        For y As Integer = 0 To mhh.Count - 1

                            Dim mh As AdomdInterop.Server.Heirarchy = DirectCast(mhh(y), AdomdInterop.Server.Heirarchy)
                            ' Here Continue For belongs to the inner index loop, so a Nothing
                            ' entry is skipped and the next hierarchy of the same set is tried.
                            If mh Is Nothing Then Continue For

                            For Each MyLevel As AdomdInterop.Server.Level In mh.Levels
                                If Not MyLevel.LevelProperties Is Nothing Then

                                    Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                    If MyLevel.Heirarchy.IsParentChildHierarchy Then

                                        If lp.Count > 0 Then

                                            'create group, use hierarchy caption
                                            newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                    String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                            'add items to the group
                                            Dim nli As ListViewItem
                                            Dim md As AdomdInterop.Parser.ParserMemberProperty

                                            For Each mp As AdomdInterop.Server.LevelProperty In lp
                                                ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                                If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                    md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                    md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                    'create a listviewitem for the property
                                                    nli = New System.Windows.Forms.ListViewItem
                                                    nli.Group = newGrp
                                                    nli.ImageIndex = 30
                                                    nli.Text = md.DisplayName
                                                    nli.Tag = md

                                                    'add the item to list in order to show it
                                                    Me.ListViewControl.Items.Add(nli)
                                                Else
                                                    ' The property is already in the List
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    Else
                                        'normal level
                                        If lp.Count > 0 Then
                                            'create group
                                            newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                    String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Name))

                                            'add items to the group
                                            Dim nli As ListViewItem
                                            Dim md As AdomdInterop.Parser.ParserMemberProperty

                                            For Each mp As AdomdInterop.Server.LevelProperty In lp
                                                ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                                If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                    md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                    md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                    'create a listviewitem for the property
                                                    nli = New System.Windows.Forms.ListViewItem
                                                    nli.Group = newGrp
                                                    nli.ImageIndex = 30
                                                    nli.Text = md.DisplayName
                                                    nli.Tag = md

                                                    'add the item to list in order to show it
                                                    Me.ListViewControl.Items.Add(nli)
                                                Else
                                                    ' Ends this level's loop at the first listed
                                                    ' property; the next level of the same hierarchy is
                                                    ' still walked.
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                        Next

                    ' A time member on columns, walked and grouped like the time member case on
                    ' rows but keyed and tagged with the Columns axis.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                        Dim mlv As AdomdInterop.Server.TimeMember = DirectCast(nd.Tag, AdomdInterop.Server.TimeMember)
                        Dim hh As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = mlv.Heirarchy

                        For Each MyLevel As AdomdInterop.Server.Level In hh.Levels
                            If Not MyLevel.LevelProperties Is Nothing Then

                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                'is this level a child?
                                If MyLevel.Heirarchy.IsParentChildHierarchy Then
                                    'parent/child level
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    'normal level
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                        Next

                    ' A range member on columns and the last case. A column item whose tag matches
                    ' none of these types adds nothing.
                    Case nd.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                        Dim mlv As AdomdInterop.Server.RangeMember = DirectCast(nd.Tag, AdomdInterop.Server.RangeMember)
                        Dim hh As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = mlv.Heirarchy
                        
                        For Each MyLevel As AdomdInterop.Server.Level In hh.Levels
                            If Not MyLevel.LevelProperties Is Nothing Then
                                Dim lp As AdomdInterop.Server.LevelProperties = MyLevel.LevelProperties

                                'is this level a child?
                                If MyLevel.Heirarchy.IsParentChildHierarchy Then
                                    'parent/child level
                                    If lp.Count > 0 Then
                                        'create group, use hierarchy caption
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Heirarchy.Caption))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists(mp.HierarchyUniqueName & ".[" & mp.Name & "]") Then

                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    'normal level
                                    If lp.Count > 0 Then
                                        'create group
                                        newGrp = GetMemberGroup(AdomdInterop.Parser.ParserAxisIndex.Columns.ToString, _
                                                                String.Format("{0} - {1}", My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN, lp.Heirarchy.Name & "." & lp.Level.Name))

                                        'add items to the group
                                        Dim nli As ListViewItem
                                        Dim md As AdomdInterop.Parser.ParserMemberProperty

                                        For Each mp As AdomdInterop.Server.LevelProperty In lp
                                            ' Confirm that if the name of the Member Property requested has already been extracted and is in the list
                                            If Not CheckItemExists_ParentChilde(mp.UniqueName) Then
                                                md = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mp)
                                                md.AxisIndex = AdomdInterop.Parser.ParserAxisIndex.Columns

                                                'create a listviewitem for the property
                                                nli = New System.Windows.Forms.ListViewItem
                                                nli.Group = newGrp
                                                nli.ImageIndex = 30
                                                nli.Text = md.DisplayName
                                                nli.Tag = md

                                                'add the item to list in order to show it
                                                Me.ListViewControl.Items.Add(nli)
                                            Else
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                        Next
                End Select
            Next
        End If

        ' The result is the number of items left in the list, and 0 when none were added. The two
        ' branches together cover every count, so the function returns through one of them.
        If Me.ListViewControl.Items.Count = 0 Then
            Return 0

        ElseIf Me.ListViewControl.Items.Count > 0 Then
            Return Me.ListViewControl.Items.Count
        End If

    End Function

#End Region

    ''' <summary>
    ''' Passes the first selected property to a DesignerClipboardDispatcher method found by
    ''' reflection on a form eight parent levels up. A new ListView carries a copy of the selected
    ''' item and the switch parameter COPY. With nothing selected the list is empty and the switch
    ''' stays an empty string, yet the dispatcher is still called. The method is looked up by name
    ''' at run time, so it must exist on that form's type and accept sender, EventArgs.Empty, the
    ''' ListView and the switch string, in that order.
    ''' </summary>
    Public Sub OnMenuCopyToClipboard_External(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyForm As System.Windows.Forms.Form = Me.FindForm

        Dim MyImportForm As System.Windows.Forms.Form
        ' The control eight Parent steps up is taken as the form. The Nothing test below covers
        ' only that final result.
        MyImportForm = Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent 'CubePlayerBrowser

        'mainwindow (save action)
        If MyImportForm Is Nothing Then Exit Sub

        ' Define a Method Information Session and Get a Method from the Main Form
        ' This is import export
        Dim mie As System.Reflection.MethodInfo = MyImportForm.GetType.GetMethod("DesignerClipboardDispatcher")
        Dim MyTableHeader As String = ""
        Dim screenShotAccess As String = ""
        Dim mySwitchParameter As String = ""
        Dim MyParameter As String = ""

        ' Only its Items collection carries data to the dispatcher; this ListView is never shown
        ' or added to a form.
        Dim nli As ListView = New ListView
        Try
            If Me.ListViewControl.SelectedItems.Count > 0 Then
                Dim newNode As ListViewItem = New ListViewItem
                ' Assigning Tag shares the listed item's ParserMemberProperty object rather than
                ' copying it.
                newNode.Tag = Me.ListViewControl.SelectedItems(0).Tag
                newNode.Text = Me.ListViewControl.SelectedItems(0).Text
                newNode.Name = Me.ListViewControl.SelectedItems(0).Text
                nli.Items.Add(newNode)
                mySwitchParameter = "COPY"

            End If
            ' Any exception is caught and discarded, whether from a missing method leaving mie
            ' Nothing or from inside the dispatcher, so in that case the click has no visible
            ' effect.
            mie.Invoke(MyImportForm, New Object() {sender, System.EventArgs.Empty, nli, mySwitchParameter})
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the control's live Items collection, not a copy, so changes made through it change
    ''' the display. Returns Nothing when the list view or its items do not exist.
    ''' </summary>
    Public ReadOnly Property DataItems() As ListView.ListViewItemCollection
        Get
            If Me.ListViewControl Is Nothing Then
                Return Nothing

            ElseIf Me.ListViewControl.Items Is Nothing Then
                Return Nothing

            Else
                Return Me.ListViewControl.Items
            End If
        End Get
    End Property

#Region "User Defined Property Properties"

    ''' <summary>
    ''' False by default, so dragging stays off until a host sets AllowDrag.
    ''' </summary>
    Private mvarAllowDrag As Boolean
    Public Property AllowDrag() As Boolean
        Get
            Return mvarAllowDrag
        End Get
        Set(ByVal value As Boolean)
            mvarAllowDrag = value
        End Set
    End Property

    ''' <summary>
    ''' Supplied by the constructor. OnListViewMouseUp reads its StandardDimensionSource popup menu.
    ''' </summary>
    Private mvarCaller As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
    Private mvarQueryDesigner As AdomdInterop.Solutions.QueryDesigner


    ''' <summary>
    ''' Browsable(False) keeps this out of the designer's property grid. Each read builds a new
    ''' ParserMemberProperties collection from the current items.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ParserMemberProperties() As AdomdInterop.Parser.ParserMemberProperties
        Get
            ' A new collection on every read, so adding to or removing from the result leaves the
            ' list view unchanged. The property objects inside it are the same ones held in the
            ' tags, though.
            Dim vl As New AdomdInterop.Parser.ParserMemberProperties

            'make sure we have member properties
            If Me.ListViewControl.Items.Count = 0 Then Return vl

            Dim mp As AdomdInterop.Parser.ParserMemberProperty

            For Each nd As ListViewItem In Me.ListViewControl.Items
                ' Only tags of exactly ParserMemberProperty are taken, in list order. AndAlso
                ' stops untagged items before GetType is called.
                If Not nd.Tag Is Nothing AndAlso nd.Tag.GetType Is GetType(AdomdInterop.Parser.ParserMemberProperty) Then
                    'convert member property
                    mp = DirectCast(nd.Tag, AdomdInterop.Parser.ParserMemberProperty)
                    vl.Add(mp)
                End If
            Next

            Return vl
        End Get
    End Property

#End Region

#Region "User Defined Form Events"

    ''' <summary>
    ''' Reports the clicked property through PropertyChanged with ItemSelected. The event is raised
    ''' with Nothing, meaning no selection, while the cube player is busy, on empty space or on an
    ''' untagged item. A tagged item of any other type raises nothing at all.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Checked before the hit test, so while a query is busy no click can select a property.
        If IsCPParentBusy Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Nothing)
            Exit Sub
        End If

        ' The mouse coordinates from the event are relative to the list view, which is the space
        ' NodeHitTest receives them in.
        Dim MyItem As ListViewItem = Me.NodeHitTest(e.X, e.Y)

        If MyItem Is Nothing Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Nothing)
            Exit Sub
        End If

        Dim MyTag As Object = MyItem.Tag
        If MyTag Is Nothing Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Nothing)
            Exit Sub
        End If

        Dim MyType As Type = MyTag.GetType
        If MyType Is GetType(Parser.ParserMemberProperty) Then
            ' The tag object itself is sent as MyData, so listeners receive the same
            ' ParserMemberProperty that the list holds.
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, MyTag)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the tooltip text in step with the property under the mouse. Over a
    ''' ParserMemberProperty item it shows that item's ShortToolTip. Elsewhere, or when ShowToolTip
    ''' is off, it shows an empty string.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        'mark control
        If mvarTooltip Is Nothing Then
            ' Recreated, bound to the list view handle, only if mvarTooltip is Nothing. The
            ' constructor already creates one, so this runs only after the field has been cleared.
            mvarTooltip = New GarroTix.Common.Tooltips(Me.ListViewControl.Handle.ToInt32, "", True, 1000, True, Color.SteelBlue, Color.White)
        End If

        If Me.ShowToolTip = False Then
            ' Cleared rather than left as it was, so turning tooltips off also hides text that was
            ' already showing.
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        Dim tip As String = String.Empty
        Dim MyCaption As String = ""

        Dim MyItem As ListViewItem = Me.NodeHitTest(e.X, e.Y)
        If MyItem Is Nothing Then
            mvarTooltip.ToolTipText = String.Empty
            Exit Sub
        Else
            MyCaption = MyItem.Text
        End If

        Dim MyTag As Object = MyItem.Tag

        If MyTag Is Nothing Then
            mvarTooltip.ToolTipText = String.Empty
            Exit Sub
        End If

        Try
            ' Items whose tags are of other types leave tip as String.Empty, which clears the
            ' tooltip.
            If MyTag.GetType Is GetType(Parser.ParserMemberProperty) Then
                tip = DirectCast(MyTag, Parser.ParserMemberProperty).ShortToolTip
            End If
        Catch ex As Exception
            ' A failure while reading ShortToolTip also clears the tooltip instead of ending the
            ' handler with an exception.
            tip = String.Empty
        End Try

        ' Assigns only when the text changes, so moving the mouse within one item does not reset
        ' the tooltip on every event.
        If tip <> mvarTooltip.ToolTipText Then
            mvarTooltip.ToolTipText = tip
        End If


    End Sub

    ''' <summary>
    ''' Shows the popup menu owned by the caller's StandardDimensionSource when the right button is
    ''' released. Nothing happens if the caller, that source or its menu is Nothing, or if another
    ''' button was released.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If mvarCaller Is Nothing Then
            Exit Sub
        Else
            If mvarCaller.StandardDimensionSource Is Nothing Then
                Exit Sub
            Else
                If mvarCaller.StandardDimensionSource.PopupMenu Is Nothing Then
                    Exit Sub
                End If

                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Dim MyMouseLocation As New Drawing.Point(e.X, e.Y)
                    ' The mouse point is relative to the list view, so PointToScreen converts it
                    ' before Show places the menu at the cursor.
                    mvarCaller.StandardDimensionSource.PopupMenu.Show(Me.ListViewControl.PointToScreen(MyMouseLocation))
                End If
            End If
        End If
     End Sub

    ''' <summary>
    ''' Starts a copy drag of a ParserMemberProperty. It does so only for a left-button drag, with
    ''' AllowDrag set, on a ListViewItem whose tag is exactly that type. Every other case returns
    ''' without dragging.
    ''' </summary>
    Protected Overrides Sub OnListViewtemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

        if not(e.Button = Windows.Forms.MouseButtons.Left) then
            Exit Sub
        end if

        if  not mvarAllowDrag then
            Exit sub
        end if

        if  e.Item.getType Is GetType(System.Windows.Forms.ListViewItem) then
            dim node as ListViewItem = Ctype(e.Item, ListViewItem)

            if  node.Tag is nothing then
                Exit sub
            end if

            if  not(node.Tag.GetType is Gettype(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)) then
                exit sub
            end if

            dim MyDataObject as new System.Windows.Forms.DataObject
            dim MyDragDropEffects as System.Windows.Forms.DragDropEffects = System.Windows.Forms.DragDropEffects.Copy

            ' The data is stored under the tag's Type, so a drop target must ask for
            ' GetType(ParserMemberProperty) to get the property object back.
            MyDataObject.SetData(node.Tag.GetType, node.Tag)

            ' Only Copy is offered, and nothing here removes the item afterwards, so it stays in
            ' this list whatever the target does. DoDragDrop returns when the drag ends.
            Me.ListViewControl.DoDragDrop(MyDataObject, MyDragDropEffects)

        end if

    End Sub

#End Region

#Region "User Defined Form Methdods"

    ''' <summary>
    ''' Property items take their icon from this list through the ImageIndex set in
    ''' ArrangeMemberProperties.
    ''' </summary>
    Public Overrides Sub InitialiseControlState()
        Me.ListViewControl.SmallImageList = Me.ImageList16
    End Sub

    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)
        ' The first column is stretched to the list's full width so a single-column view fills the
        ' control. The Columns.Count test keeps this from indexing a list with no columns.
        If Not Me.ListViewControl Is Nothing AndAlso Me.ListViewControl.Columns.Count > 0 Then
            Me.ListViewControl.Columns(0).Width = Me.ListViewControl.Width
        End If
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Set from outside through CPParentForm. It is separate from the caller given to the
    ''' constructor and stays Nothing until assigned.
    ''' </summary>
    Private mvarCPParentForm As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
    Public Property CPParentForm() As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
        Get
            Return mvarCPParentForm
        End Get
        Set(ByVal value As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource)
            mvarCPParentForm = value
        End Set
    End Property

    ''' <summary>
    ''' True only when CPParentForm and its CubePlayerResultsTableSource both exist and that source,
    ''' cast to CubePlayerTableSource, reports IsQuery2000Busy. Exit Try jumps past End Try to the
    ''' final False. Any exception, an invalid cast included, also gives False.
    ''' </summary>
    Public ReadOnly Property IsCPParentBusy() As Boolean
        Get
            Try
                'prevent withdrawal if the cube player is busy
                If CPParentForm Is Nothing Then Exit Try
                If CPParentForm.CubePlayerResultsTableSource Is Nothing Then Exit Try
                If CType(CPParentForm.CubePlayerResultsTableSource, CubePlayerTableSource).IsQuery2000Busy Then
                    Return True
                End If
            Catch ex As Exception
                'swallow exception
            End Try

            Return False
        End Get
    End Property

#End Region

    Private Sub QueryDesignerMemberPropertySource_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick

    End Sub

#Region "Events"

    ''' <summary>
    ''' Signature of PropertyChanged handlers. MyData is passed ByRef, so a handler may assign it.
    ''' When raised for ItemSelected it carries the selected ParserMemberProperty, or Nothing when
    ''' there is no selection.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByVal MySender As QueryDesignerMemberPropertySource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)

    ''' <summary>
    ''' Raised from OnListViewMouseDown; hosts subscribe to it to learn which property the user
    ''' picked.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangeHandler

#End Region

End Class

End Namespace
