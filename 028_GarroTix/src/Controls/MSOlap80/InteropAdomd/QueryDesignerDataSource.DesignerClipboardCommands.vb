' Puts OLAP elements onto this designer's list view in two ways. One copies the items of another
' designer list view. The other takes an element string and either adds new members, a hierarchy
' or a level, or rebuilds the currently selected item around the named element. Both paths look
' objects up through Cube, add them through DropItemOnListView, and wrap edits in BeginUpdate and
' EndUpdate on ListViewControl. After a change they raise PropertyChanged with
' HierarchiesInDesignerColumnList so listeners can reload. The paste path also stores the source
' list in DesignerClipboard and, when asked only to check, reports through ExternalClipboardEmpty
' whether that list holds anything.
Imports System
Imports System.ComponentModel
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports C1.Win.C1Input
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContextSource

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits AdomdControlBase.BaseToolBarListView

#Region " Property - Propertychanged event "
#End Region     'Property - Propertychanged event

#Region " Methods - Designer Clipboard  Functionality "

#Region " Drop element on ListView Data "

    '[EXTERNAL CLIPBOARD]

    Public Sub OnMenuExternal_DesignerClipboardPaste(ByVal MySender As Object, _
                                                     ByVal e As System.EventArgs, _
                                                     ByVal DesignerItemsListView As ListView, _
                                                     Optional ByVal MySource As String = "")

        '[GET DATA FROM DESIGNER EXTERNAL CLIPBOARD LISTVIEW]
        Dim NewItem As ListViewItem
        ' With MySource "CHECK" (compared case-sensitively) the method only records whether the
        ' source list has items; any other value copies acceptable items onto this list and then
        ' selects one. DesignerClipboard is set to the given list on both paths.
        Dim ListItem As ListViewItem
        Dim ElementName As String = ""

        Dim BusinessMessage As String = ""

        Dim sMessage As String = ""

        Try

            'SET DESIGNER LIST VIEW FOR PASTE
            DesignerClipboard = DesignerItemsListView

            'CHECK IF CLIPBOARD HAS ITEMS
            If MySource = "CHECK" Then

                ' Zero items counts as empty, so a check against a cleared source list sets
                ' ExternalClipboardEmpty to True, and one or more items sets it to False.
                If DesignerItemsListView.Items.Count > 0 Then
                    ExternalClipboardEmpty = False
                Else
                    ExternalClipboardEmpty = True
                End If

            Else

                'COPY PASTE
                If DesignerItemsListView.Items.Count > 0 Then

                    'CYCLE ITEMS AND CREATE A NEW LIST ITEM WITH NEW TAG
                    Me.ListViewControl.BeginUpdate()
                    ' Each source item is gated by CheckDropedItemOnListView_External with its tag
                    ' cast to IHierarchy, and only items that pass are dropped. An exception in
                    ' any iteration ends the loop and is discarded by the empty Catch, so items
                    ' dropped before it stay on the list and no PropertyChanged is raised.
                    For Each ListItem In DesignerItemsListView.Items

                        ' NewItem copies Text, Name and Tag from the source item; after the loop
                        ' it holds the copy of the last source item, which the auto-select step
                        ' below reads.
                        NewItem = New ListViewItem()

                        NewItem.Tag = ListItem.Tag
                        NewItem.Text = ListItem.Text
                        NewItem.Name = ListItem.Name

                        If CheckDropedItemOnListView_External(CType(ListItem.Tag, IHierarchy), ListItem.Tag, True) = True Then
                            ' Only the tag is handed on, so what reaches DropItemOnListView is the
                            ' source item's own tag object.
                            DropItemOnListView(NewItem.Tag, False)
                        End If
                    Next
                    Me.ListViewControl.EndUpdate()

                    ' Raise ListChanged event.
                    ' Reset list
                    RaiseEvent PropertyChanged(Me, PropertyEnum.HierarchiesInDesignerColumnList, Nothing)

                End If
            End If
        Catch ex As Exception

        End Try


        Dim SelectedIndex As Integer = 0

        'AUTO SELECT ITEM
        If MySource = "CHECK" Then

        Else

            'AUTO SELECT ITEM
            If Not IsNothing(NewItem) AndAlso NewItem.Index > -1 Then
                ' Selection runs after the Try even when the copy failed. If NewItem exists and
                ' its Index is not -1 (a ListViewItem reports -1 while it belongs to no ListView),
                ' that index is selected; otherwise ListViewSelectItem chooses. With an empty
                ' source list NewItem stays Nothing and the fallback runs.
                ListViewControl_Selection(NewItem.Index)
            Else
                ListViewSelectItem()
            End If

        End If

        Me.ListViewControl.EndUpdate()

    End Sub
#End Region     'Drop element on ListView Data

#Region " Drop element on ListView Data (DIRECT) "
    ''' <summary>
    ''' Applies ElementName to the list in one of two ways. With OperationType "Cube" and an element
    ''' string carrying one of three prefixes, it adds new items and returns. Otherwise, when
    ''' exactly one item is selected and has a tag, ElementName is treated as a unique name: the
    ''' selected item's tag is replaced by an object of matching kind rebuilt around the looked-up
    ''' element, and its text and sometimes its icon are updated. ReturnObjectType and OperationType
    ''' steer which rebuild runs.
    ''' </summary>
    Public Sub OnMenuExternal_DesignerParameterSetElement(ByVal MySender As Object, _
                                                         ByVal e As System.EventArgs, _
                                                         ByVal ElementName As String, _
                                                         Optional ByVal OperationType As String = "", _
                                                         Optional ByVal ReturnObjectType As String = "")

        'THIS CODE IS USED IN PARAMETER SET EDITOR FOR SETTING ELEMENTS VIA SWITCH DEFAULT MEMBERS

        Dim sMessage As String = ""
        ' DataDestination starts as "ROW" and is replaced from DataType below; any DataType other
        ' than the three tested keeps "ROW". In this method only "MEASURE" changes behaviour,
        ' turning pasted members into measures.
        Dim DataDestination As String = "ROW"

        Dim IconIndex As AdomdControlBase.OlapIcons16
        Dim MemberLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim LevelAndMembers() As String
        Dim MemberItems() As String
        Dim MemberCaption As String
        Dim MemberParts() As String
        Dim MeasureGroup As CPMeasureGroup
        Dim NewMeasureItem As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim NewMemberItem As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim HierarchyObject As Heirarchy
        Dim HierarchyName As String
        Dim LevelItem As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim LevelName As String
        Dim SelectedItem As ListViewItem
        Dim MemberObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim CPMemberMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim OldCPMember As CPMember
        Dim NewCPMember As CPMember
        Dim ParentMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim HierarchyUniqueName As String
        Dim LevelObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim OldCPLevel As CPLevel
        Dim NewCPLevel As CPLevel
        Dim NewParentLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim NewMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim OldMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim OldRange As RangeMember
        Dim NewRange As RangeMember
        Dim RangeBoundMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim NewParallelPeriod As CPParallelPeriod
        Dim NewPeriodsToDate As CPPeriodsToDate
        Dim OldTimeMember As TimeMember
        Dim NewTimeMember As TimeMember
        Dim TimeBaseMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        ' Set while a BeginUpdate below has no EndUpdate yet, so the Finally ends only an open update.
        Dim updateBegun As Boolean = False

        If DataType = DataTypeEnum.ColumnData Then
            DataDestination = "COLUMN"
        ElseIf DataType = DataTypeEnum.FilterData Then
            DataDestination = "FILTER"
        ElseIf DataType = DataTypeEnum.MeasureData Then
            DataDestination = "MEASURE"
        End If

        Try

            ' The comparison is case-sensitive, so "cube" falls through to the selected-item path.
            If OperationType = "Cube" Then

                ' A member string is the prefix, a level unique name, the level separator, then
                ' members joined by the member separator, each member being a unique name and a
                ' caption joined by the caption separator. For example, prefix +
                ' "L|€||L||€|U1|€|C|€|A|€||M||€|U2|€|C|€|B" yields level "L" and members (U1, A)
                ' and (U2, B).
                If ElementName.StartsWith("MEMBERS|€€||M||€€|") Then

                    ' The length passed is the full length minus the prefix length, so the result
                    ' is everything after the prefix: the level name and the members.
                    ElementName = ElementName.Substring("MEMBERS|€€||M||€€|".Length, ElementName.Length - "MEMBERS|€€||M||€€|".Length)
                    LevelAndMembers = Split(ElementName, "|€||L||€|")

                    ' An unknown level exits before BeginUpdate, leaving the list unchanged and
                    ' raising nothing.
                    MemberLevel = Cube.LevelFromUniqueName(LevelAndMembers(0))
                    If MemberLevel Is Nothing Then
                        Exit Sub
                    End If

                    ' Without the level separator LevelAndMembers has one element, so index 1
                    ' throws and the Catch ends the call with no change. Split returns at least
                    ' one element even for an empty string, so the Length test always passes.
                    ' Empty pieces, such as one after a trailing separator, are skipped inside the
                    ' loop instead.
                    MemberItems = Split(LevelAndMembers(1), "|€||M||€|")
                    If MemberItems.Length > 0 Then

                        Me.ListViewControl.BeginUpdate()
                        updateBegun = True
                        For Each MemberItem As String In MemberItems

                            If Not String.IsNullOrEmpty(MemberItem) Then
                                MemberParts = Split(MemberItem, "|€|C|€|")
                                ' A piece without the caption separator has no MemberParts(1). The
                                ' exception ends the loop, keeping earlier drops, no
                                ' PropertyChanged is raised, and the Finally closes the open
                                ' update.
                                MemberCaption = MemberParts(1)

                                If DataDestination = "MEASURE" Then
                                    ' Each member gets its own new Standard CPMeasureGroup built
                                    ' on the looked-up level, plus a local-scope Measure. Its
                                    ' unique name comes from the piece, and its Caption,
                                    ' MemberCaption and Name all take the caption.
                                    MeasureGroup = New CPMeasureGroup(MemberLevel, MeasureGroupEnum.Standard)
                                    NewMeasureItem = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(MeasureGroup, MeasureScopeEnum.Local)
                                    NewMeasureItem.UniqueName = MemberParts(0)
                                    NewMeasureItem.Caption = MemberCaption
                                    NewMeasureItem.MemberCaption = MemberCaption
                                    NewMeasureItem.Name = MemberCaption
                                    DropItemOnListView(NewMeasureItem, False)
                                Else
                                    ' Outside measure lists the piece becomes a Member on the
                                    ' looked-up level, with the same unique name and caption
                                    ' fields set.
                                    NewMemberItem = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(MemberLevel)
                                    NewMemberItem.UniqueName = MemberParts(0)
                                    NewMemberItem.Caption = MemberCaption
                                    NewMemberItem.MemberCaption = MemberCaption
                                    NewMemberItem.Name = MemberCaption
                                    DropItemOnListView(NewMemberItem, False)
                                End If
                            End If
                        Next
                        Me.ListViewControl.EndUpdate()
                        updateBegun = False

                        ' One PropertyChanged covers the whole batch. The Exit Sub skips the
                        ' selected-item path and the final Refresh, and because updateBegun is
                        ' already False the Finally ends nothing more.
                        RaiseEvent PropertyChanged(Me, PropertyEnum.HierarchiesInDesignerColumnList, Nothing)
                        Exit Sub
                    End If

                ElseIf ElementName.StartsWith("HIERARCHY|€€||H||€€|") Then

                    ' A hierarchy string carries only the prefix and a hierarchy unique name. The
                    ' name is resolved through HeirarchyFromUniqueName, and an unknown one exits
                    ' with nothing changed.
                    ElementName = ElementName.Substring("HIERARCHY|€€||H||€€|".Length, ElementName.Length - "HIERARCHY|€€||H||€€|".Length)
                    HierarchyName = ElementName
                    HierarchyObject = Cube.HeirarchyFromUniqueName(HierarchyName)
                    If HierarchyObject Is Nothing Then
                        Exit Sub
                    End If

                    DropItemOnListView(HierarchyObject, False)
                    Me.ListViewControl.EndUpdate()

                    RaiseEvent PropertyChanged(Me, PropertyEnum.HierarchiesInDesignerColumnList, Nothing)
                    Exit Sub

                ElseIf ElementName.StartsWith("LEVEL|€€||L||€€|") Then

                    ' A level string is the prefix followed by a level unique name. Like the
                    ' hierarchy case, it drops one object, raises PropertyChanged and returns, or
                    ' exits unchanged when the level is unknown.
                    ElementName = ElementName.Substring("LEVEL|€€||L||€€|".Length, ElementName.Length - "LEVEL|€€||L||€€|".Length)
                    LevelName = ElementName
                    LevelItem = Cube.LevelFromUniqueName(LevelName)
                    If LevelItem Is Nothing Then
                        Exit Sub
                    End If

                    DropItemOnListView(LevelItem, False)
                    Me.ListViewControl.EndUpdate()

                    RaiseEvent PropertyChanged(Me, PropertyEnum.HierarchiesInDesignerColumnList, Nothing)
                    Exit Sub

                End If
            End If

            ' Reached when OperationType is not "Cube" or the string has none of the three
            ' prefixes. With zero or several selected items, nothing happens beyond the Refresh at
            ' the end.
            If Not IsNothing(Me.ListViewControl.SelectedItems) AndAlso Me.ListViewControl.SelectedItems.Count = 1 Then

                SelectedItem = Me.ListViewControl.SelectedItems(0)

                If Not SelectedItem.Tag Is Nothing Then

                    ' The branches below are tried in order and the first match wins, so a tag
                    ' that fits two tests takes the earlier branch.
                    Me.ListViewControl.BeginUpdate()
                    updateBegun = True

                    ' A Member or Level tag with ReturnObjectType "Members" is replaced by the
                    ' member named by ElementName. The icon is CalculatedMember or Member, and
                    ' TimeMember overrides either when the member's dimension is a time dimension.
                    If (SelectedItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) AndAlso ReturnObjectType = "Members") Or _
                       (SelectedItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) AndAlso ReturnObjectType = "Members") Then

                        MemberObject = Cube.MemberFromUniqueName(ElementName)
                        ' Exiting here, or at the other lookup checks below, leaves the selected
                        ' item unchanged and raises no PropertyChanged. The Finally still ends the
                        ' open update because updateBegun is True.
                        If MemberObject Is Nothing Then
                            Exit Sub
                        End If
                        SelectedItem.Text = MemberObject.Caption
                        SelectedItem.Tag = MemberObject

                        If MemberObject.IsCalculatedMember Then
                            IconIndex = AdomdControlBase.OlapIcons16.CalculatedMember
                        Else
                            IconIndex = AdomdControlBase.OlapIcons16.Member
                        End If
                        If MemberObject.Dimension.IsTimeDimension Then
                            IconIndex = AdomdControlBase.OlapIcons16.TimeMember
                        End If
                        SelectedItem.ImageIndex = IconIndex

                    ElseIf SelectedItem.Tag.GetType Is GetType(CPMember) AndAlso ReturnObjectType = "Members" Then

                        ' With "Members", a CPMember tag is replaced by the looked-up Member
                        ' itself. Only text and tag change; the icon stays as it was.
                        CPMemberMember = Cube.MemberFromUniqueName(ElementName)
                        If CPMemberMember Is Nothing Then
                            Exit Sub
                        End If
                        SelectedItem.Text = CPMemberMember.Caption
                        SelectedItem.Tag = CPMemberMember

                    ElseIf SelectedItem.Tag.GetType Is GetType(CPMember) Then

                        ' Any other ReturnObjectType keeps the CPMember kind: CloneSetNewParent
                        ' builds a new CPMember from the old one with the looked-up member as
                        ' parent, and the item shows that new caption.
                        OldCPMember = CType(SelectedItem.Tag, CPMember)
                        ParentMember = Cube.MemberFromUniqueName(ElementName)
                        If ParentMember Is Nothing Then
                            Exit Sub
                        End If
                        NewCPMember = OldCPMember.CloneSetNewParent(OldCPMember, ParentMember)
                        SelectedItem.Text = NewCPMember.Caption
                        SelectedItem.Tag = NewCPMember

                    ElseIf SelectedItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Or _
                           (SelectedItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Or ReturnObjectType = "Levels") Then

                        ' This test joins with Or, so a Level tag, a Member tag, or any remaining
                        ' tag when ReturnObjectType is "Levels" lands here. With "Levels", the
                        ' CPLevel, Measure, RangeMember and TimeMember branches below are
                        ' therefore never reached.
                        LevelObject = Cube.LevelFromUniqueName(ElementName)
                        If LevelObject Is Nothing Then
                            Exit Sub
                        End If
                        With LevelObject
                            ' Depth picks the icon: depths 0 to 15 map to Level0 to Level15, and
                            ' anything else, such as depth 16, maps to LevelOther.
                            Select Case .Depth
                                Case 0
                                    IconIndex = AdomdControlBase.OlapIcons16.Level0
                                Case 1
                                    IconIndex = AdomdControlBase.OlapIcons16.Level1
                                Case 2
                                    IconIndex = AdomdControlBase.OlapIcons16.Level2
                                Case 3
                                    IconIndex = AdomdControlBase.OlapIcons16.Level3
                                Case 4
                                    IconIndex = AdomdControlBase.OlapIcons16.Level4
                                Case 5
                                    IconIndex = AdomdControlBase.OlapIcons16.Level5
                                Case 6
                                    IconIndex = AdomdControlBase.OlapIcons16.Level6
                                Case 7
                                    IconIndex = AdomdControlBase.OlapIcons16.Level7
                                Case 8
                                    IconIndex = AdomdControlBase.OlapIcons16.Level8
                                Case 9
                                    IconIndex = AdomdControlBase.OlapIcons16.Level9
                                Case 10
                                    IconIndex = AdomdControlBase.OlapIcons16.Level10
                                Case 11
                                    IconIndex = AdomdControlBase.OlapIcons16.Level11
                                Case 12
                                    IconIndex = AdomdControlBase.OlapIcons16.Level12
                                Case 13
                                    IconIndex = AdomdControlBase.OlapIcons16.Level13
                                Case 14
                                    IconIndex = AdomdControlBase.OlapIcons16.Level14
                                Case 15
                                    IconIndex = AdomdControlBase.OlapIcons16.Level15
                                Case Else
                                    IconIndex = AdomdControlBase.OlapIcons16.LevelOther
                            End Select
                            HierarchyUniqueName = .HierarchyUniqueName
                        End With
                        SelectedItem.Text = LevelObject.Caption
                        SelectedItem.Tag = LevelObject
                        SelectedItem.ImageIndex = IconIndex

                    ElseIf SelectedItem.Tag.GetType Is GetType(CPLevel) Then

                        ' The new parent level is looked up first, so an unknown name exits before
                        ' the old CPLevel is read.
                        NewParentLevel = Cube.LevelFromUniqueName(ElementName)
                        If NewParentLevel Is Nothing Then
                            Exit Sub
                        End If
                        OldCPLevel = CType(SelectedItem.Tag, CPLevel)
                        NewCPLevel = New CPLevel(NewParentLevel, OldCPLevel.IsAllMember, True)
                        If NewCPLevel Is Nothing Then
                            Exit Sub
                        End If
                        NewCPLevel.CPInnerFunction = OldCPLevel.CPInnerFunction
                        ' The tag stored on the item is the result of CloneSetNewParent on the old
                        ' CPLevel with the looked-up level as parent.
                        NewCPLevel = OldCPLevel.CloneSetNewParent(OldCPLevel, NewParentLevel)
                        SelectedItem.Text = NewCPLevel.Caption
                        SelectedItem.Tag = NewCPLevel

                    ElseIf SelectedItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then

                        OldMeasure = CType(SelectedItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
8:                      NewMeasure = Cube.MeasureFromUniqueName(ElementName)

                        ' Only measures whose MeasureTemplateType is neither "" nor "0" are
                        ' rebuilt from a template. For all others, the looked-up cube measure is
                        ' stored as it is, along with its caption.
                        If CType(SelectedItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MeasureTemplateType <> "" AndAlso _
                           CType(SelectedItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MeasureTemplateType <> "0" Then

                            ' ToUpper makes the test case-insensitive, so "measure1" also
                            ' qualifies. It copies the new measure's unique name, format string
                            ' and solve order into the old measure's SimpleCalculationMeasure1
                            ' fields before the clone below reads the old measure.
                            If OperationType.ToUpper = "MEASURE1" Then
                                OldMeasure.SimpleCalculationMeasure1 = NewMeasure.UniqueName
                                OldMeasure.SimpleCalculationMeasure1format = NewMeasure.FormatString
                                OldMeasure.SimpleCalculationMeasure1solveorder = NewMeasure.SolveOrder
                            End If

                            ' Clone receives the old measure with its MemberCaption, SolveOrder
                            ' and FormatString. MeasureTemplate is then called with the old
                            ' template type and seven empty strings, and each call's result
                            ' replaces NewMeasure.
                            NewMeasure = NewMeasure.Clone(CType(SelectedItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure), CType(SelectedItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MemberCaption, CType(SelectedItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SolveOrder, CType(SelectedItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).FormatString)
                            NewMeasure = NewMeasure.MeasureTemplate(CType(SelectedItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MeasureTemplateType, "", "", "", "", "", "", "")
                        End If

                        SelectedItem.Text = NewMeasure.Caption
                        SelectedItem.Tag = NewMeasure

                    ElseIf SelectedItem.Tag.GetType Is GetType(RangeMember) Then

                        OldRange = CType(SelectedItem.Tag, RangeMember)
                        RangeBoundMember = Cube.MemberFromUniqueName(ElementName)

                        ' "RangeMemberEnd" (case-sensitive) swaps the range's end and keeps
                        ' OldRange.StartMember; any other value swaps the start and keeps
                        ' OldRange.EndMember. In both cases periods-to-date are rebuilt on the new
                        ' bound member with each old Level, parallel periods are rebuilt with the
                        ' old Level, Lag and option, and DefaultAction is carried over.
                        If OperationType = "RangeMemberEnd" Then

                            NewRange = New RangeMember(OldRange.StartMember, RangeBoundMember)

                            For Each OldPeriodsToDate As CPPeriodsToDate In OldRange.CPPeriodsToDates
                                NewPeriodsToDate = New CPPeriodsToDate(RangeBoundMember, Nothing)
                                NewPeriodsToDate.Level = OldPeriodsToDate.Level
                                NewRange.CPPeriodsToDates.Add(NewPeriodsToDate)
                            Next

                            For Each OldParallelPeriod As CPParallelPeriod In OldRange.CPParallelPeriods
                                ' Parallel periods here are based on NewRange itself, whereas the
                                ' periods-to-date above are based on the single bound member.
                                NewParallelPeriod = New CPParallelPeriod(NewRange, OldParallelPeriod.Level, OldParallelPeriod.Lag, OldParallelPeriod.CPParallelPeriodOption)
                                NewRange.CPParallelPeriods.Add(NewParallelPeriod)
                            Next

                            NewRange.DefaultAction = OldRange.DefaultAction

                        Else

                            NewRange = New RangeMember(RangeBoundMember, OldRange.EndMember)

                            For Each OldPeriodsToDate As CPPeriodsToDate In OldRange.CPPeriodsToDates
                                NewPeriodsToDate = New CPPeriodsToDate(RangeBoundMember, Nothing)
                                NewPeriodsToDate.Level = OldPeriodsToDate.Level
                                NewRange.CPPeriodsToDates.Add(NewPeriodsToDate)
                            Next

                            For Each OldParallelPeriod As CPParallelPeriod In OldRange.CPParallelPeriods
                                NewParallelPeriod = New CPParallelPeriod(NewRange, OldParallelPeriod.Level, OldParallelPeriod.Lag, OldParallelPeriod.CPParallelPeriodOption)
                                NewRange.CPParallelPeriods.Add(NewParallelPeriod)
                            Next

                            NewRange.DefaultAction = OldRange.DefaultAction

                        End If

                        SelectedItem.Text = NewRange.Caption
                        SelectedItem.Tag = NewRange

                    ElseIf SelectedItem.Tag.GetType Is GetType(TimeMember) Then

                        OldTimeMember = CType(SelectedItem.Tag, TimeMember)
                        TimeBaseMember = Cube.MemberFromUniqueName(ElementName)
                        ' The time member is rebuilt around the looked-up member with Nothing as
                        ' the second argument. It then receives new periods-to-date on that base
                        ' member with each old Level, and new parallel periods.
                        NewTimeMember = New TimeMember(TimeBaseMember, Nothing)

                        For Each OldPeriodsToDate As CPPeriodsToDate In OldTimeMember.CPPeriodsToDates
                            NewPeriodsToDate = New CPPeriodsToDate(TimeBaseMember, Nothing)
                            NewPeriodsToDate.Level = OldPeriodsToDate.Level
                            NewTimeMember.CPPeriodsToDates.Add(NewPeriodsToDate)
                        Next

                        For Each OldParallelPeriod As CPParallelPeriod In OldTimeMember.CPParallelPeriods
                            ' Each parallel period is created with CPOption.None and then given
                            ' the old Level and option, so it ends with the old Level, Lag and
                            ' option on the new base member.
                            NewParallelPeriod = New CPParallelPeriod(TimeBaseMember, OldParallelPeriod.Level, OldParallelPeriod.Lag, CPParallelPeriod.CPOption.None)
                            NewParallelPeriod.Level = OldParallelPeriod.Level
                            NewParallelPeriod.CPParallelPeriodOption = OldParallelPeriod.CPParallelPeriodOption
                            NewTimeMember.CPParallelPeriods.Add(NewParallelPeriod)
                        Next

                        NewTimeMember.DefaultAction = OldTimeMember.DefaultAction
                        SelectedItem.Text = NewTimeMember.Caption
                        SelectedItem.Tag = NewTimeMember

                    End If

                    ' Ends the update for every selected-item branch that finishes. Clearing
                    ' updateBegun afterwards stops the Finally from ending the update a second
                    ' time.
                    Me.ListViewControl.EndUpdate()
                    updateBegun = False

                    ' Raised even when no branch matched the tag's type, since only the
                    ' selection-count and Nothing-tag tests guard it.
                    RaiseEvent PropertyChanged(Me, PropertyEnum.HierarchiesInDesignerColumnList, Nothing)

                End If
            End If

        Catch ex As Exception

        Finally
            ' Runs on every exit from the Try, including each Exit Sub and a caught exception, so
            ' an update opened by either BeginUpdate above is closed.
            If updateBegun Then Me.ListViewControl.EndUpdate()
        End Try

        Dim SelectedIndex As Integer = 0
        ' Reached only when the Try finishes without an Exit Sub, so the early-return paths end
        ' without this repaint; calls whose exception was caught above still reach it.
        Me.ListViewControl.Refresh()

    End Sub
#End Region     'Drop element on ListView Data (DIRECT)

#End Region     'Methods - Designer Clipboard  Functionality

End Class
End Namespace
