' Handles every drop on this query designer list and turns it into a new or changed list row. A
' drop on the second column of a row tagged with an IHierarchy element combines the two elements:
' dropping an element on itself duplicates it, a different hierarchy builds tuples over the
' clipboard selection, and the same hierarchy builds a range or a set, often after a modal
' question. Later paths handle catalog files, the delete button, rows dragged within or between
' lists, and extending a member or range in place. Anything left over, and any exception, ends at
' InsertMsg in DropItemOnListView.
Imports GarroTix.Strings

Imports GarroTix.Orion
Imports GarroTix.Orion.Core

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Common.Tooltips

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class QueryDesignerDataSource
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region " Listview Drag And Drop "

        ''' <summary>
        ''' Runs for every drop on this control. The sender is either the list view itself or, for
        ''' drops on toolbar buttons, the button. The paths are tried in a fixed order: hierarchy
        ''' combining, catalog file, non-list sender, dragged list row, and in-place range
        ''' extension. Each path ends with Exit Sub once it has acted. A drop that none of them
        ''' takes, including a drop on an empty list, is handed to DropItemOnListView at InsertMsg
        ''' together with the data stored under mvarFormatString.
        ''' </summary>
        Protected Overrides Sub OnListViewDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

            ' The outer Catch is empty and sits just before the InsertMsg label. An exception
            ' thrown anywhere in this block is therefore swallowed, and execution still continues
            ' at InsertMsg, which hands the raw drop data to DropItemOnListView as if no special
            ' case had matched.
            Try

                ' Holds the dragged ListViewItem when the drag came from a list view. The tuple
                ' loop later overwrites it with each clipboard item, and the list-row path with
                ' the item read straight from the drop data.
                Dim itemInToolBar As ListViewItem
                Dim subItemSelected As ListViewItem.ListViewSubItem
                ' setOfMembers lives for the whole method, so its value carries across iterations
                ' of the clipboard loop below. measureTuple is cleared at the start of each.
                Dim setOfMembers As List(Of IBaseOlapElement) = Nothing
                Dim measureTuple As Measure = Nothing

                ' e.X and e.Y are screen coordinates, so they are converted to the list view's
                ' client space before hit testing. The row under the cursor becomes the drop
                ' target, and the hit subitem tells which column the drop landed on.
                Dim pt As Point = ListViewControl.PointToClient(New Point(e.X, e.Y))
                Dim itemInListView As ListViewItem = ListViewControl.GetItemAt(pt.X, pt.Y)
                subItemSelected = ListViewControl.HitTest(pt).SubItem

                Dim success As Boolean = False

                ' CPVersion is compared as a string. When it is exactly "2.0" the whole combining
                ' logic is skipped, and the drop goes straight to the catalog-file check and the
                ' paths after it.
                If CPVersion <> "2.0" Then

                    Dim formats() As String

                    ' Combining needs a row under the cursor and a hit subitem. The next test
                    ' reads SubItems(1), so only a drop on the second column of a row qualifies; a
                    ' drop on the first column or on blank space falls through to the later paths.
                    If Not itemInListView Is Nothing AndAlso Not subItemSelected Is Nothing AndAlso itemInListView.SubItems.Count > 0 Then

                        ' Subitems are matched by GetHashCode, so this holds when the hit subitem
                        ' is the row's second subitem object itself.
                        If itemInListView.SubItems(1).GetHashCode() = subItemSelected.GetHashCode() Then

                            formats = e.Data.GetFormats

                            ' A row's Tag is the OLAP element that the row stands for. Only rows
                            ' tagged with an IHierarchy take part in combining; other tags drop
                            ' out of this block and fall through to the later paths.
                            Dim itemTagValue As Object = itemInListView.Tag
                            ' itemToBeInserted receives the dropped element. If it is still
                            ' Nothing once the format checks are done, combining is skipped
                            ' entirely.
                            Dim itemToBeInserted As Object = Nothing
                            Dim isMemberUniqueNameWithParallelPEriod As Boolean = False

                            If TypeOf itemTagValue Is IHierarchy Then

                                ' itenIHierarchy starts as the target row's element. The clipboard
                                ' loop in the different-hierarchy case reassigns it on each pass.
                                Dim itenIHierarchy As IHierarchy = CType(itemTagValue, IHierarchy)

                                ' zistenie objektu kt sme presunuli
                                If e.Data.GetDataPresent(GetType(System.Windows.Forms.ListViewItem).FullName) Then
                                    ' formats(1), the second format the data object reports, is
                                    ' read for the dragged ListViewItem. itemInToolBar stays
                                    ' Nothing when the drag did not come from a list view, and
                                    ' that later makes tupleOldSelected False.
                                    If Not formats(1) Is Nothing AndAlso Not e.Data.GetData(formats(1)) Is Nothing AndAlso e.Data.GetData(formats(1)).GetType() Is GetType(System.Windows.Forms.ListViewItem) Then
                                        itemInToolBar = CType(e.Data.GetData(formats(1)), System.Windows.Forms.ListViewItem)
                                    End If
                                End If

                                ' The type checks run in a fixed order, but each hit reads the
                                ' data stored under formats(0), the first format offered, not
                                ' under the format just tested. The element to insert is therefore
                                ' whatever object sits under the first format.
                                If formats.Length > 0 Then

                                    If e.Data.GetDataPresent(GetType(Member).FullName) Then
                                        itemToBeInserted = e.Data.GetData(formats(0))
                                    ElseIf e.Data.GetDataPresent(GetType(Measure).FullName) Then
                                        itemToBeInserted = e.Data.GetData(formats(0))
                                    ElseIf e.Data.GetDataPresent(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).FullName) Then
                                        itemToBeInserted = e.Data.GetData(formats(0))
                                    ElseIf e.Data.GetDataPresent(GetType(LocalCalculatedMember).FullName) Then
                                        itemToBeInserted = e.Data.GetData(formats(0))
                                    ElseIf e.Data.GetDataPresent(GetType(LocalCalculatedSet).FullName) Then
                                        itemToBeInserted = e.Data.GetData(formats(0))
                                    ElseIf e.Data.GetDataPresent(GetType(TimeMember).FullName) Then
                                        itemToBeInserted = e.Data.GetData(formats(0))
                                    ElseIf e.Data.GetDataPresent(GetType(System.Windows.Forms.ListViewItem).FullName) Then
                                        ' A dragged list row carries its element in Tag. A tag
                                        ' that is none of the nine element types listed below is
                                        ' discarded. With no element to insert, the drop skips
                                        ' combining and continues to the later paths.
                                        itemToBeInserted = CType(e.Data.GetData(formats(0)), System.Windows.Forms.ListViewItem).Tag
                                        ' tag nema byt poradove cislo
                                        ' v pripade kedy toolbar nema povolene tieto svojeps
                                        If Not TypeOf itemToBeInserted Is Member AndAlso _
                                        Not TypeOf itemToBeInserted Is Measure AndAlso _
                                        Not TypeOf itemToBeInserted Is TimeMember AndAlso _
                                        Not TypeOf itemToBeInserted Is Level AndAlso _
                                        Not TypeOf itemToBeInserted Is LocalCalculatedMember AndAlso _
                                        Not TypeOf itemToBeInserted Is LocalCalculatedSet AndAlso _
                                        Not TypeOf itemToBeInserted Is RangeMember AndAlso _
                                        Not TypeOf itemToBeInserted Is CPLevel AndAlso _
                                        Not TypeOf itemToBeInserted Is CPMember Then itemToBeInserted = Nothing
                                    End If
                                End If

                                ' Only an element that implements IHierarchy is combined. Any
                                ' other non-empty element skips this block, and the drop continues
                                ' to the catalog-file check and the paths after it.
                                If Not itemToBeInserted Is Nothing Then

                                    ' zistime co prirastame
                                    If TypeOf itemToBeInserted Is IHierarchy Then

                                        ' Three cases follow, chosen by comparing the two
                                        ' elements. The same unique name within the same hierarchy
                                        ' means the element was dropped on itself, and it is
                                        ' duplicated. A different hierarchy builds tuples.
                                        ' Otherwise the member and CPMember pairs may become a
                                        ' range, and everything else falls to the default code
                                        ' that builds a set.
                                        Dim insItemIHierarchy As IHierarchy = CType(itemToBeInserted, IHierarchy)
                                        ' resultMember receives a combined CPMember. The branch
                                        ' that fills it leaves it to a shared block at the end of
                                        ' its case, which adds it as a new row.
                                        Dim resultMember As CPMember = Nothing

                                        'ak davame na seba tedy s celou dimenziou
                                        If itenIHierarchy.UniqueName = insItemIHierarchy.UniqueName AndAlso _
                                        itenIHierarchy.Heirarchy.UniqueName = insItemIHierarchy.Heirarchy.UniqueName Then

                                            ' 0. context member promenna

                                            If TypeOf itenIHierarchy Is CPMember Then
                                                ' For a CPMember, the dropped element is cloned and
                                                ' left in resultMember. Unlike most self-drop
                                                ' branches this one does not exit here; the row is
                                                ' added by the shared block after the type checks,
                                                ' where CPmemberIconIndex picks the icon.
                                                Dim contextMember As CPMember = CType(insItemIHierarchy, CPMember)
                                                resultMember = contextMember.Clone(contextMember)
                                                Dim captionToUse As String = ""

                                            ElseIf TypeOf itenIHierarchy Is LocalCalculatedMember Then

                                                Dim dataBeingAdded As String = ""
                                                Dim addedName As Boolean = False

                                                Dim lcm As LocalCalculatedMember = CType(insItemIHierarchy, LocalCalculatedMember)

                                                Dim nameCollection As New StringCollection()
                                                Dim tryedName As String = ""
                                                ' The rename dialog is seeded with the caption, or
                                                ' with the name when the caption is empty. That same
                                                ' text is the only entry in the name collection
                                                ' passed to the dialog.
                                                If lcm.Caption <> "" Then
                                                    tryedName = lcm.Caption
                                                Else
                                                    tryedName = lcm.Name
                                                End If
                                                nameCollection.Add(tryedName)

                                                Dim renameForm As New GarroTix.CubePlayer.Viewer.DialogRenameSomething(tryedName, nameCollection)
                                                renameForm.ImageList16 = ImageList16
                                                renameForm.ImageList16Olap = ImageList16Olap
                                                renameForm.InitButtonIcons()

                                                ' The dialog is owned by CPParentForm when one is
                                                ' set, otherwise by this control. After it closes,
                                                ' the dialog is pushed back and its owner brought to
                                                ' the front. The measure dialog and the set-or-range
                                                ' dialogs below repeat this pattern.
                                                If Not CPParentForm Is Nothing Then
                                                    CType(renameForm, System.Windows.Forms.Form).ShowDialog(CPParentForm)
                                                    CType(renameForm, System.Windows.Forms.Control).SendToBack()
                                                    CType(CPParentForm, System.Windows.Forms.Control).BringToFront()
                                                Else
                                                    CType(renameForm, System.Windows.Forms.Form).ShowDialog(Me)
                                                    CType(renameForm, System.Windows.Forms.Control).SendToBack()
                                                    Me.BringToFront()
                                                End If

                                                ' Only an OK result yields a name. Cancelling leaves
                                                ' addedName False, and the Return below ends the
                                                ' drop without adding anything.
                                                If renameForm.DialogOk Then
                                                    dataBeingAdded = renameForm.NewName
                                                    addedName = True
                                                End If

                                                ' The dialog is closed and disposed at this point,
                                                ' so the entered name has to be copied out before
                                                ' this line.
                                                CType(renameForm, System.Windows.Forms.Form).Close()
                                                CType(renameForm, System.ComponentModel.Component).Dispose()
                                                renameForm = Nothing

                                                If Not addedName Then Return

                                                ' The clone takes the name entered in the dialog. If
                                                ' Clone returns Nothing no row is added, but the
                                                ' Exit Sub still ends the drop.
                                                Dim lcmcloned As LocalCalculatedMember = lcm.Clone(lcm, dataBeingAdded)

                                                If Not lcmcloned Is Nothing Then

                                                    ' BlockListViewItemSelection is set just before
                                                    ' AddListItem and cleared as soon as the new row's
                                                    ' Tag is set. The add paths below bracket their
                                                    ' additions the same way.
                                                    BlockListViewItemSelection = True
                                                    ' pridavame polozku do listview
                                                    If lcmcloned.Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                                                        ' Members of a time dimension get the task-list icon
                                                        ' and all others the member icon. AddListItem is
                                                        ' passed resultMember, which is still Nothing on
                                                        ' this branch, and the row's Tag is then set to the
                                                        ' clone.
                                                        itemInListView = AddListItem(lcmcloned.Caption, resultMember, Icon.CHMTasklist)
                                                    Else
                                                        itemInListView = AddListItem(lcmcloned.Caption, resultMember, Icon.CHMmember)
                                                    End If
                                                    itemInListView.Tag = lcmcloned
                                                    BlockListViewItemSelection = False

                                                    ' After an add, the list is repainted,
                                                    ' PropertyChanged is raised with PropertyEnum.Empthy
                                                    ' and no value, and ListViewSelectItem runs. The add
                                                    ' paths below finish with the same three steps.
                                                    ListViewControl.Refresh()

                                                    RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                    ListViewSelectItem()
                                                End If
                                                Exit Sub

                                            ElseIf TypeOf itenIHierarchy Is Measure Then

                                                Dim dataBeingAdded As String = ""
                                                Dim measureIndex As Integer = 0
                                                Dim selectedFormatString As String = ""
                                                Dim addedMeasure As Boolean = False

                                                ' When the element is a measure, the target measure
                                                ' supplies both the dialog defaults and the clone.
                                                ' The dropped element contributes only its
                                                ' hierarchy, its caption and its name.
                                                Dim sourceMeasure As Measure = CType(itenIHierarchy, Measure)
                                                Dim formMeasureTuple As FrmTupleMeasureDetails = New FrmTupleMeasureDetails("", "")
                                                formMeasureTuple.ImageList16 = ImageList16
                                                formMeasureTuple.ImageList16Olap = ImageList16Olap

                                                If sourceMeasure.IsItTuple Then
                                                    ' InputHierarchyUN joins two hierarchy strings with
                                                    ' five pipe characters. For a plain measure whose
                                                    ' HierarchyUniqueName is "A", dropped with an
                                                    ' element of hierarchy "B", the value is "A|||||B".
                                                    ' A tuple measure uses its TupleHierarchies string
                                                    ' for the first part instead.
                                                    formMeasureTuple.InputHierarchyUN = sourceMeasure.TupleHierarchies & "|||||" & insItemIHierarchy.Heirarchy.UniqueName
                                                Else
                                                    formMeasureTuple.InputHierarchyUN = sourceMeasure.HierarchyUniqueName & "|||||" & insItemIHierarchy.Heirarchy.UniqueName
                                                End If
                                                ' Defaults are filled in before the dialog opens.
                                                ' SolveOrder falls back to 0 when the source's value
                                                ' is empty, and FormatString falls back to an empty
                                                ' string. The proposed name is the source's
                                                ' MemberCaption, a comma, and the dropped element's
                                                ' caption, or its name when the caption is empty,
                                                ' for example "Sales,Bikes". Without a MemberCaption
                                                ' the proposed name is empty.
                                                formMeasureTuple.SetButtonIcons()

                                                ' < START GET DEFAULT VALUES > 

                                                If Not String.IsNullOrEmpty(sourceMeasure.SolveOrder) Then formMeasureTuple.SolveOrder = sourceMeasure.SolveOrder.ToString() _
                                                Else formMeasureTuple.SolveOrder = 0
                                                If Not sourceMeasure.FormatString Is Nothing Then formMeasureTuple.FormatString = sourceMeasure.FormatString Else formMeasureTuple.FormatString = ""
                                                If Not sourceMeasure.MemberCaption Is Nothing Then
                                                    If insItemIHierarchy.Caption <> "" Then formMeasureTuple.MeasureName = sourceMeasure.MemberCaption & "," & insItemIHierarchy.Caption _
                                                    Else formMeasureTuple.MeasureName = sourceMeasure.MemberCaption & "," & insItemIHierarchy.Name
                                                Else
                                                    formMeasureTuple.MeasureName = ""
                                                End If
                                                ' < END GET DEFAULT VALUES > 

                                                If Not CPParentForm Is Nothing Then
                                                    CType(formMeasureTuple, System.Windows.Forms.Form).ShowDialog(CPParentForm)
                                                    CType(formMeasureTuple, System.Windows.Forms.Control).SendToBack()
                                                    CType(CPParentForm, System.Windows.Forms.Control).BringToFront()
                                                Else
                                                    CType(formMeasureTuple, System.Windows.Forms.Form).ShowDialog(Me)
                                                    CType(formMeasureTuple, System.Windows.Forms.Control).SendToBack()
                                                    Me.BringToFront()
                                                End If

                                                ' The index, the name from the dialog's text box and
                                                ' the format string from its combo box are copied
                                                ' out before the dialog is disposed. Cancelling
                                                ' leaves addedMeasure False, and the drop ends with
                                                ' nothing added.
                                                If formMeasureTuple.DialogOk Then
                                                    addedMeasure = True
                                                    measureIndex = formMeasureTuple.Index
                                                    dataBeingAdded = formMeasureTuple.txtMeasureName.Text
                                                    measureIndex = formMeasureTuple.Index
                                                    selectedFormatString = formMeasureTuple.cboFormatString.Text
                                                End If

                                                CType(formMeasureTuple, System.Windows.Forms.Form).Close()
                                                CType(formMeasureTuple, System.ComponentModel.Component).Dispose()
                                                formMeasureTuple = Nothing

                                                If Not addedMeasure Then
                                                    Return
                                                End If

                                                ' The clone is built from the target measure with
                                                ' the new name, index and format string, and is
                                                ' added with the measure icon. A Nothing result adds
                                                ' no row, but the drop still ends.
                                                Dim measureClon As Measure = sourceMeasure.Clone(sourceMeasure, dataBeingAdded, measureIndex, selectedFormatString)

                                                If Not measureClon Is Nothing Then

                                                    BlockListViewItemSelection = True
                                                    itemInListView = AddListItem(measureClon.Caption, measureClon, Icon.CHMMeasure)

                                                    itemInListView.Tag = measureClon
                                                    BlockListViewItemSelection = False

                                                    ListViewControl.Refresh()

                                                    RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                    ListViewSelectItem()
                                                End If
                                                Exit Sub

                                            ElseIf TypeOf itenIHierarchy Is Member Then

                                                ' When the element is a Member, the copy is built
                                                ' one of two ways. For an Xmla server it is rebuilt
                                                ' from its level, with the unique name taken from
                                                ' MemberDef. For any other server, MemberDef is
                                                ' passed to the constructor.
                                                Dim listMember As Member = CType(itenIHierarchy, Member)

                                                Dim coppiedMember As Member
                                                If listMember.Level.ServerType = OlapServerType.Xmla Then
                                                    coppiedMember = New Member(listMember.Level)
                                                    coppiedMember.UniqueName = listMember.MemberDef.UniqueName
                                                Else
                                                    coppiedMember = New Member(listMember.Level, listMember.MemberDef)
                                                End If

                                                ' The unique name, caption and member caption are
                                                ' copied from the original after construction. The
                                                ' copy therefore ends up with the original's unique
                                                ' name on both server kinds.
                                                coppiedMember.UniqueName = listMember.UniqueName
                                                coppiedMember.Caption = listMember.Caption
                                                coppiedMember.MemberCaption = listMember.MemberCaption

                                                BlockListViewItemSelection = True

                                                ' Time-dimension members get the task-list icon, and
                                                ' all others the single-member icon.
                                                If listMember.Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                                                    itemInListView = AddListItem(listMember.Caption, coppiedMember, Icon.CHMTasklist)
                                                Else
                                                    itemInListView = AddListItem(listMember.Caption, coppiedMember, Icon.CHMMemberSingle)
                                                End If
                                                itemInListView.Tag = coppiedMember

                                                BlockListViewItemSelection = False

                                                ListViewControl.Refresh()

                                                RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                ListViewSelectItem()
                                                Exit Sub

                                            ElseIf TypeOf itenIHierarchy Is TimeMember Then

                                                ' When the element is a TimeMember, its
                                                ' period-to-date and parallel-period children are
                                                ' rebuilt, not reused. Each new child takes the
                                                ' original child's Level, and a parallel period also
                                                ' takes its Lag and CPParallelPeriodOption.
                                                Dim time As TimeMember = CType(itenIHierarchy, TimeMember)
                                                Dim mainMember As Member = Nothing
                                                Dim newCpTimeMember As TimeMember

                                                ' When MCPBaseElement is set, the new TimeMember
                                                ' comes from ClonePeriodsToDate. mainMember stays
                                                ' Nothing on this branch, so the rebuilt children
                                                ' are constructed with Nothing as their member.
                                                If Not time.MCPBaseElement Is Nothing Then
                                                    ' kedze je to member z calendar view tak je to cpmember, a nie member

                                                    newCpTimeMember = ClonePeriodsToDate(time)
                                                    ' jeho chylidky skopirujeme, ale ich parametre treba zmeniast
                                                    For Each cpPeriodTd As CPPeriodsToDate In time.CPPeriodsToDates

                                                        Dim cptd As New CPPeriodsToDate(mainMember, Nothing)
                                                        cptd.Level = cpPeriodTd.Level

                                                        newCpTimeMember.CPPeriodsToDates.Add(cptd)
                                                    Next

                                                    For Each cppp As CPParallelPeriod In time.CPParallelPeriods

                                                        Dim subNewCpTimeMember As CPParallelPeriod
                                                        subNewCpTimeMember = New CPParallelPeriod(mainMember, cppp.Level, cppp.Lag)

                                                        subNewCpTimeMember.Level = cppp.Level
                                                        subNewCpTimeMember.CPParallelPeriodOption = cppp.CPParallelPeriodOption

                                                        newCpTimeMember.CPParallelPeriods.Add(subNewCpTimeMember)

                                                    Next

                                                    ' DefaultAction is copied on both branches, so the
                                                    ' copy keeps the original's default action.
                                                    newCpTimeMember.DefaultAction = time.DefaultAction
                                                Else
                                                    ' jeho chylidky skopirujeme, ale ich parametre treba zmeniast
                                                    mainMember = Cube.MemberFromUniqueName(time.Member.UniqueName)

                                                    ' Without MCPBaseElement, the member is looked up
                                                    ' again in Cube by the original member's unique
                                                    ' name. The new TimeMember and every rebuilt child
                                                    ' are attached to that looked-up member.
                                                    newCpTimeMember = New TimeMember(mainMember, Nothing)

                                                    For Each cpPeriodTd As CPPeriodsToDate In time.CPPeriodsToDates

                                                        Dim cptd As New CPPeriodsToDate(mainMember, Nothing)
                                                        cptd.Level = cpPeriodTd.Level

                                                        newCpTimeMember.CPPeriodsToDates.Add(cptd)
                                                    Next

                                                    For Each cppp As CPParallelPeriod In time.CPParallelPeriods

                                                        Dim subNewCpTimeMember As CPParallelPeriod
                                                        subNewCpTimeMember = New CPParallelPeriod(mainMember, cppp.Level, cppp.Lag)

                                                        subNewCpTimeMember.Level = cppp.Level
                                                        subNewCpTimeMember.CPParallelPeriodOption = cppp.CPParallelPeriodOption

                                                        newCpTimeMember.CPParallelPeriods.Add(subNewCpTimeMember)

                                                    Next

                                                    newCpTimeMember.DefaultAction = time.DefaultAction

                                                End If

                                                BlockListViewItemSelection = True

                                                ' The icon depends on the dimension type: a time
                                                ' dimension gets the task-list icon, and any other
                                                ' dimension the time-member icon.
                                                If time.Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                                                    itemInListView = AddListItem(time.Caption, newCpTimeMember, Icon.CHMTasklist)
                                                Else
                                                    itemInListView = AddListItem(time.Caption, newCpTimeMember, Icon.CHMTimeMember)
                                                End If

                                                itemInListView.Tag = newCpTimeMember

                                                BlockListViewItemSelection = False

                                                ListViewControl.Refresh()

                                                RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                ListViewSelectItem()

                                                Exit Sub
                                            ElseIf TypeOf itenIHierarchy Is Level Then

                                                Dim listLevel As Level = CType(itenIHierarchy, Level)

                                                ' When the element is a Level, the Level copy
                                                ' constructor makes a new instance, and
                                                ' ReturnLevelIcon picks the icon from that copy.
                                                Dim clonedLevel As New Level(listLevel)
                                                BlockListViewItemSelection = True

                                                itemInListView = AddListItem(listLevel.Caption, clonedLevel, ReturnLevelIcon(clonedLevel))
                                                itemInListView.Tag = clonedLevel

                                                BlockListViewItemSelection = False

                                                ListViewControl.Refresh()

                                                RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                ListViewSelectItem()
                                                Exit Sub

                                            ElseIf TypeOf itenIHierarchy Is CPLevel Then

                                                Dim listCPLevel As CPLevel = CType(itenIHierarchy, CPLevel)

                                                ' When the element is a CPLevel, CloneSetNewParent
                                                ' is given the CPLevel and its own Level as the new
                                                ' parent. The result is added with the ellipsis
                                                ' icon.
                                                Dim cpLevelList As CPLevel = listCPLevel.CloneSetNewParent(listCPLevel, listCPLevel.Level)

                                                BlockListViewItemSelection = True

                                                itemInListView = AddListItem(listCPLevel.Caption, cpLevelList, Icon.CourierElipse16)
                                                itemInListView.Tag = cpLevelList

                                                BlockListViewItemSelection = False

                                                ListViewControl.Refresh()

                                                RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                ListViewSelectItem()

                                                Exit Sub
                                            ElseIf TypeOf itenIHierarchy Is CPMember Then

                                                resultMember = CType(itenIHierarchy, CPMember)

                                            ElseIf TypeOf itenIHierarchy Is RangeMember Then

                                                Dim sourceRange As RangeMember = CType(itenIHierarchy, RangeMember)

                                                ' When the element is a RangeMember, a new range is
                                                ' built over the same start and end members.
                                                Dim rangeMemberClon As RangeMember = New RangeMember(sourceRange.StartMember, sourceRange.EndMember)

                                                BlockListViewItemSelection = True

                                                ' For a time dimension the icon follows
                                                ' DefaultAction: Periodtodate shows the search icon,
                                                ' and any other action the search-arrow icon. A
                                                ' range on any other dimension gets the range icon.
                                                If sourceRange.Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then

                                                    If sourceRange.DefaultAction = CPParallelPeriod.CPOption.Periodtodate Then
                                                        itemInListView = AddListItem(sourceRange.Caption, rangeMemberClon, Icon.CHMTasklistSearch)
                                                    Else
                                                        itemInListView = AddListItem(sourceRange.Caption, rangeMemberClon, Icon.CHMTasklistSearchArrow)
                                                    End If
                                                Else
                                                    itemInListView = AddListItem(sourceRange.Caption, rangeMemberClon, Icon.CHMMemberRange)
                                                End If

                                                itemInListView.Tag = rangeMemberClon

                                                BlockListViewItemSelection = False

                                                ListViewControl.Refresh()

                                                RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                ListViewSelectItem()

                                                Exit Sub
                                            End If

                                            ' Reached by the self-drop branches that set
                                            ' resultMember instead of exiting. An element that
                                            ' matches none of the branches leaves resultMember
                                            ' Nothing, and the Exit Sub below ends the drop with
                                            ' no row added.
                                            If Not resultMember Is Nothing Then

                                                Dim memberIcon As Integer = CPmemberIconIndex(resultMember)

                                                BlockListViewItemSelection = True

                                                itemInListView = AddListItem(resultMember.Caption, resultMember, memberIcon)
                                                itemInListView.Tag = resultMember

                                                BlockListViewItemSelection = False

                                                ListViewControl.Refresh()

                                                RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                ListViewSelectItem()

                                            End If
                                            ' Every self-drop ends here, whether or not a row was
                                            ' added.
                                            Exit Sub

                                            'ak davame member z inej dimenzie
                                        ElseIf itenIHierarchy.Heirarchy.UniqueName <> insItemIHierarchy.Heirarchy.UniqueName Then

                                            ' zmena ked davame na measure a potom iny member tej istej dimenzie
                                            If Not CType(itenIHierarchy, IBaseObject).GetType Is GetType(Measure) Then
                                                ' Skipped only when the target's runtime type is
                                                ' exactly Measure. A type derived from Measure still
                                                ' goes through CheckDropedItemOnListView_External.
                                                CheckDropedItemOnListView_External(insItemIHierarchy, itenIHierarchy, False)
                                            End If

                                            ' [1] KONTROLA ODZNACENIA RELATIVE MEASURE
                                            If TypeOf insItemIHierarchy Is Measure AndAlso _
                                            CType(insItemIHierarchy, Measure).IsTemplate AndAlso CType(insItemIHierarchy, Measure).IsRelativeMeasureType Then

                                                ' A dropped template measure of the relative type is
                                                ' switched to not included but visible.
                                                ' BlocCheckedChange is set before the two flags
                                                ' change, and this method leaves it True.
                                                Me.BlocCheckedChange = True
                                                CType(insItemIHierarchy, Measure).IsIncluded = False
                                                CType(insItemIHierarchy, Measure).IsVisible = True

                                            End If

                                            ' DoWeHaveParallelTime fills ParalleTimeHierarchy.
                                            ' When that is non-empty and either element belongs to
                                            ' that hierarchy, a warning is shown and the drop
                                            ' ends. No tuple is ever built with the parallel-time
                                            ' hierarchy.
                                            DoWeHaveParallelTime()

                                            If ParalleTimeHierarchy <> "" Then
                                                If itenIHierarchy.Heirarchy.UniqueName = ParalleTimeHierarchy Or _
                                                    insItemIHierarchy.Heirarchy.UniqueName = ParalleTimeHierarchy Then
                                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0048_ERROR_TUPLE_ANDPARALLEL & vbCrLf & _
                                                                    My.Resources.CubePlayerLocalization.Z0048_ERROR_TUPLE_ANDPARALLEL_1 & "." & vbCrLf, _
                                                                    "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                    Exit Sub
                                                End If
                                            End If

                                            ' FIX MULTIPLE SELECTIONS OF COLUMN TUPLE RESULT IN ERRRO - member set expected
                                            Dim itemInMorePreviously As Boolean = False
                                            If Not ListSelectinClipboarda Is Nothing AndAlso ListSelectinClipboarda.Items.Count > 1 Then itemInMorePreviously = True
                                            Dim itemOldSelected As Boolean = False
                                            ' check if we havent already droped multiple selection befor on same imitemInListView - is in clipboard
                                            If Not itemInListView Is Nothing Then
                                                ' SelectedIndex holds the indexes of previously
                                                ' selected rows. itemOldSelected records whether the
                                                ' target row is one of them.
                                                For f As Integer = 0 To SelectedIndex.Count - 1
                                                    If SelectedIndex(f) = itemInListView.Index Then
                                                        itemOldSelected = True
                                                        Exit For
                                                    End If
                                                Next
                                            End If

                                            Dim tupleOldSelected As Boolean = False
                                            ' check if we havent already droped multiple selection befor on same imitemInListView - is in clipboard
                                            If Not itemInToolBar Is Nothing Then
                                                ' tupleOldSelected does the same for the dragged
                                                ' row. It stays False when the drag did not come
                                                ' from a list view.
                                                For f As Integer = 0 To SelectedIndex.Count - 1
                                                    If SelectedIndex(f) = itemInToolBar.Index Then
                                                        tupleOldSelected = True
                                                        Exit For
                                                    End If
                                                Next
                                            End If

                                            If mvarDataType = DataTypeEnum.ColumnData Then

                                            Else
                                                ' nothing to do - default common behaviour
                                            End If

                                            ' The two flags decide what the clipboard loop
                                            ' combines. True means each clipboard item becomes the
                                            ' target and the dropped element is added to it. False
                                            ' means each clipboard item is added to the target
                                            ' row. Example: target row 3 unselected and dragged
                                            ' row 5 selected gives False. Neither row selected
                                            ' gives True, after ListViewControl_Selection is
                                            ' called with index 3.
                                            Dim determinBasedOnFirstitemInClipboard As Boolean = False
                                            If Not itemOldSelected AndAlso Not tupleOldSelected Then
                                                determinBasedOnFirstitemInClipboard = True
                                                ' itemInListView cannot be Nothing here, because the
                                                ' combining path already required a row under the
                                                ' cursor.
                                                ListViewControl_Selection(itemInListView.Index)

                                            ElseIf itemOldSelected AndAlso tupleOldSelected Then
                                                ' iba prvy je v clipboarde
                                                determinBasedOnFirstitemInClipboard = True
                                                ListViewControl_Selection(itemInListView.Index)

                                            ElseIf itemOldSelected AndAlso Not tupleOldSelected Then
                                                ' iba drup je v clip board
                                                determinBasedOnFirstitemInClipboard = True

                                            ElseIf Not itemOldSelected AndAlso tupleOldSelected Then
                                                ' ani jeden nie je
                                                determinBasedOnFirstitemInClipboard = False

                                            End If

                                            'rozhodujem ci iba jeden stav, alebo iba druhy
                                            For i As Integer = 0 To ListSelectinClipboarda.Items.Count - 1

                                                resultMember = Nothing
                                                measureTuple = Nothing
                                                ' When the flag is True, itenIHierarchy is replaced
                                                ' by the clipboard item's tag while
                                                ' insItemIHierarchy stays the dropped element. When
                                                ' it is False, the clipboard tag becomes
                                                ' insItemIHierarchy and the target is read from
                                                ' itemInListView.Tag.
                                                If determinBasedOnFirstitemInClipboard Then
                                                    itemInToolBar = ListSelectinClipboarda.Items.Item(i)
                                                    itenIHierarchy = CType(itemInToolBar.Tag, IHierarchy)
                                                Else
                                                    itemInToolBar = ListSelectinClipboarda.Items.Item(i)
                                                    insItemIHierarchy = CType(itemInToolBar.Tag, IHierarchy)
                                                    itenIHierarchy = CType(itemInListView.Tag, IHierarchy)
                                                End If

                                                If TypeOf itenIHierarchy Is Member Then

                                                    ' For a Member target, CreateTuple combines it with
                                                    ' the inserted element. IsAllMember is passed to
                                                    ' each tuple, set and level factory call in this
                                                    ' method.
                                                    resultMember = CPMember.CreateTuple(itenIHierarchy, insItemIHierarchy, IsAllMember)

                                                ElseIf TypeOf itenIHierarchy Is Measure Then

                                                    ' The relative-template test below reads
                                                    ' itenIHierarchy, the measure of this pass. A
                                                    ' relative template measure there stops the whole
                                                    ' drop.
                                                    Dim NotSupportedMeasureTupleCP As CPMember = Nothing

                                                    ' < START Non tuple measure >

                                                    If CType(itenIHierarchy, Measure).IsTemplate AndAlso CType(itenIHierarchy, Measure).IsRelativeMeasureType Then
                                                        System.Windows.Forms.MessageBox.Show( _
                                                            My.Resources.CubePlayerLocalization.Z0076_RELATIVE_MEASURE & "." _
                                                            , "CubePlayer", MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                                                        Return
                                                    End If

                                                    ' < END Non tuple measure >

                                                    ' < START Not supported Combination >
                                                    If Not (TypeOf insItemIHierarchy Is Member Or
                                                            TypeOf insItemIHierarchy Is Level Or
                                                            TypeOf insItemIHierarchy Is CPLevel Or
                                                            TypeOf insItemIHierarchy Is LocalCalculatedMember Or
                                                            TypeOf insItemIHierarchy Is RangeMember Or
                                                            (TypeOf insItemIHierarchy Is RangeMember AndAlso CType(insItemIHierarchy, RangeMember).DefaultAction = CPParallelPeriod.CPOption.Periodtodate) Or
                                                            TypeOf insItemIHierarchy Is CPMember) Then

                                                        ' An inserted element of any kind outside the listed
                                                        ' types is refused with a warning. The Return ends
                                                        ' the whole drop, including any clipboard items not
                                                        ' yet processed.
                                                        itemToBeInserted = Nothing
                                                        System.Windows.Forms.MessageBox.Show( _
                                                        My.Resources.CubePlayerLocalization.Z0069_NOT_SUPPORTES & "." _
                                                        , "CubePlayer", MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                                                        Return
                                                    End If
                                                    ' < END Not supported Combination > 

                                                    Dim queryMeasureMembers As Boolean = False

                                                    ' < START CHECK IF MEMBER IS LCM MAIN - > NO MORE PARTICIPATION > 
                                                    If TypeOf insItemIHierarchy Is CPMember Then

                                                        Dim cpmember2 As CPMember = CType(insItemIHierarchy, CPMember)

                                                        ' For a CPMember, the option decides what happens.
                                                        ' Tuple is refused: cpmember2 is cleared, so the
                                                        ' check below warns and returns. Previousmember,
                                                        ' NextMember, SetLcm and Set are expanded into their
                                                        ' members. The range and period options in the
                                                        ' middle Case, and any option without a Case, fall
                                                        ' through to a single measure tuple.
                                                        Select Case cpmember2.CPMemberOption

                                                            Case CPMember.CPOption.Tuple

                                                                cpmember2 = Nothing

                                                            Case CPMember.CPOption.Ranged, _
                                                            CPMember.CPOption.PeriodTodateNextMember, _
                                                            CPMember.CPOption.PeriodTodatePreviousMember, _
                                                            CPMember.CPOption.ClosingPeriod, _
                                                            CPMember.CPOption.OpeningPeriod, _
                                                            CPMember.CPOption.PeriodTodateMember

                                                            Case CPMember.CPOption.Previousmember, _
                                                            CPMember.CPOption.NextMember, _
                                                            CPMember.CPOption.SetLcm, _
                                                            CPMember.CPOption.[Set]

                                                                queryMeasureMembers = True

                                                        End Select

                                                        If IsNothing(cpmember2) Then
                                                            System.Windows.Forms.MessageBox.Show( _
                                                            My.Resources.CubePlayerLocalization.Z0069_NOT_SUPPORTES & ".." _
                                                            , "CubePlayer", MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                                                            Return
                                                        End If

                                                    ElseIf TypeOf insItemIHierarchy Is LocalCalculatedMember Then ' Parallel period deped

                                                    ElseIf TypeOf insItemIHierarchy Is Level Or _
                                                        (TypeOf insItemIHierarchy Is RangeMember AndAlso CType(insItemIHierarchy, RangeMember).DefaultAction <> CPParallelPeriod.CPOption.Periodtodate) Or _
                                                        TypeOf insItemIHierarchy Is CPLevel Then

                                                        ' Levels, CPLevels, and ranges whose DefaultAction
                                                        ' is not Periodtodate are also expanded into their
                                                        ' members. A LocalCalculatedMember or a Periodtodate
                                                        ' range leaves queryMeasureMembers False and becomes
                                                        ' a single measure tuple.
                                                        queryMeasureMembers = True

                                                    ElseIf TypeOf insItemIHierarchy Is RangeMember Then
                                                        NotSupportedMeasureTupleCP = CPMember.CreateCPRangeMember(insItemIHierarchy)
                                                    End If

                                                    If queryMeasureMembers Then

                                                        ' The members come from an MDX query with an empty
                                                        ' set on axis 0 and the inserted element's unique
                                                        ' name on axis 1. For unique name
                                                        ' [Product].[Category] in cube Sales, the text is
                                                        ' "Select {} on 0, [Product].[Category] on 1", a
                                                        ' line break, " FROM ", a line break, then
                                                        ' "[Sales]". An empty result ends the drop silently.
                                                        setOfMembers = Cube.GetMembers("Select {} on 0, " & insItemIHierarchy.UniqueName & " on 1" & vbCrLf & " FROM " & vbCrLf & "[" & Cube.Name & "]", 1)

                                                        If setOfMembers.Count < 1 Then Exit Sub

                                                        Dim messageCollin As String = ""

                                                        ' The confirmation quotes the member count. For
                                                        ' example, 12 returned members means up to 12 new
                                                        ' measure rows. Answering No ends the drop without
                                                        ' adding anything.
                                                        messageCollin = My.Resources.CubePlayerLocalization.Z0070_MEASURE_TUPLE_MULTIPLE & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0070_MEASURE_TUPLE_MULTIPLE_1a & _
                                                        " " & setOfMembers.Count.ToString & " " & My.Resources.CubePlayerLocalization.Z0070_MEASURE_TUPLE_MULTIPLE_1b & "." & vbCrLf

                                                        messageCollin += vbCrLf & My.Resources.CubePlayerLocalization.Z0070_MEASURE_TUPLE_MULTIPLE_2 & "?"

                                                        If MessageBox.Show(messageCollin, _
                                                        "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                                                            'its a really bad trick , but the only solutino.
                                                            Return
                                                        End If
                                                    End If

                                                    If Not setOfMembers Is Nothing AndAlso setOfMembers.Count > 0 Then

                                                        ' One measure tuple is added for each returned
                                                        ' member, and a member for which GetMeasureTuple
                                                        ' returns Nothing is skipped. The Exit Sub after the
                                                        ' loop ends the whole drop, so once a set has been
                                                        ' expanded no later clipboard item is processed.
                                                        For Each setMember As IBaseOlapElement In setOfMembers

                                                            BlockListViewItemSelection = True

                                                            measureTuple = GetMeasureTuple(itenIHierarchy, CType(setMember, IHierarchy))

                                                            If Not measureTuple Is Nothing Then
                                                                itemInListView = AddListItem(measureTuple.Caption, measureTuple, Icon.CHMMeasure)
                                                                itemInListView.Tag = measureTuple
                                                            End If

                                                        Next

                                                        BlockListViewItemSelection = False

                                                        ListViewControl.Refresh()

                                                        RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                        ListViewSelectItem()

                                                        Exit Sub

                                                    Else
                                                        ' Without an expansion, GetMeasureTuple pairs the
                                                        ' measure with the inserted element, and the result
                                                        ' is added after the type checks.
                                                        measureTuple = GetMeasureTuple(itenIHierarchy, insItemIHierarchy)
                                                    End If

                                                ElseIf TypeOf itenIHierarchy Is Level Then

                                                    ' For a Level target, CreateLevel first wraps the
                                                    ' level as a CPMember, then CreateTuple combines it.
                                                    ' The CPLevel, LocalCalculatedSet, RangeMember and
                                                    ' TimeMember branches below follow the same
                                                    ' wrap-then-tuple pattern, each with its own
                                                    ' factory.
                                                    Dim cpToBeInserted As CPMember = Nothing
                                                    cpToBeInserted = CPMember.CreateLevel(itenIHierarchy, IsAllMember)
                                                    resultMember = CPMember.CreateTuple(cpToBeInserted, insItemIHierarchy, IsAllMember)

                                                ElseIf TypeOf itenIHierarchy Is CPLevel Then

                                                    Dim cpLevelCloned As CPMember = Nothing
                                                    cpLevelCloned = CPMember.CreateLevel(itenIHierarchy, IsAllMember)
                                                    resultMember = CPMember.CreateTuple(cpLevelCloned, insItemIHierarchy, IsAllMember)

                                                ElseIf TypeOf itenIHierarchy Is LocalCalculatedSet Then
                                                    Dim newLcs As CPMember = Nothing
                                                    newLcs = CPMember.CreateCPSet(itenIHierarchy, IsAllMember, Nothing)
                                                    resultMember = CPMember.CreateTuple(newLcs, insItemIHierarchy, IsAllMember)

                                                ElseIf TypeOf itenIHierarchy Is RangeMember Then

                                                    Dim cprm As CPMember = Nothing
                                                    cprm = Nothing
                                                    cprm = CPMember.CreateCPRangeMember(itenIHierarchy)
                                                    resultMember = CPMember.CreateTuple(cprm, insItemIHierarchy, IsAllMember)

                                                ElseIf TypeOf itenIHierarchy Is TimeMember Then

                                                    Dim cpmCloned2 As CPMember = Nothing
                                                    cpmCloned2 = Nothing
                                                    cpmCloned2 = CPMember.CreateCPTimeMember(itenIHierarchy)
                                                    resultMember = CPMember.CreateTuple(cpmCloned2, insItemIHierarchy, IsAllMember)
                                                ElseIf TypeOf itenIHierarchy Is CPMember Then

                                                    Dim cpmember2 As CPMember = CType(itenIHierarchy, CPMember)

                                                    Dim tupleTitleError As String = ""

                                                    ' For a Tuple option the existing tuple is extended
                                                    ' with the inserted element. If
                                                    ' DoesTupleContainsHierarchy returns True the tuple
                                                    ' is cloned first; otherwise a new CPMember on the
                                                    ' same Parent is built. Either way,
                                                    ' CloneTuple_AddToTuple is called with the original,
                                                    ' its TupleHierarchiesCount and the inserted
                                                    ' element.
                                                    Select Case cpmember2.CPMemberOption

                                                        Case CPMember.CPOption.Tuple

                                                            If cpmember2.DoesTupleContainsHierarchy(cpmember2, insItemIHierarchy) Then

                                                                tupleTitleError = cpmember2.HierarchyErrorString

                                                                resultMember = cpmember2.Clone(cpmember2)
                                                                resultMember.CloneTuple_AddToTuple(cpmember2, cpmember2.TupleHierarchiesCount, insItemIHierarchy)
                                                                Dim tupleNewID As String = resultMember.UniqueName

                                                            Else

                                                                resultMember = New CPMember(cpmember2.Parent, True, True)
                                                                resultMember.CloneTuple_AddToTuple(cpmember2, cpmember2.TupleHierarchiesCount, insItemIHierarchy)

                                                            End If

                                                        ' The period, navigation and level options are
                                                        ' passed to CreateTuple directly. Set and SetLcm are
                                                        ' first rebuilt with CreateCPSet. Ranged has no Case
                                                        ' here, unlike in the set-building code further
                                                        ' down.
                                                        Case CPMember.CPOption.Parallelperiod, _
                                                        CPMember.CPOption.PeriodTodateNextMember, _
                                                        CPMember.CPOption.PeriodTodatePreviousMember, _
                                                        CPMember.CPOption.ClosingPeriod, _
                                                        CPMember.CPOption.OpeningPeriod, _
                                                        CPMember.CPOption.PeriodTodateMember, _
                                                        CPMember.CPOption.Previousmember, _
                                                        CPMember.CPOption.NextMember, _
                                                        CPMember.CPOption.Level, _
                                                        CPMember.CPOption.LevelLcm

                                                            resultMember = CPMember.CreateTuple(itenIHierarchy, insItemIHierarchy, IsAllMember)

                                                        Case CPMember.CPOption.[Set]
                                                            Dim tupleofSetVer As CPMember = Nothing
                                                            tupleofSetVer = CPMember.CreateCPSet(itenIHierarchy, IsAllMember, Nothing)
                                                            resultMember = CPMember.CreateTuple(tupleofSetVer, insItemIHierarchy, IsAllMember)
                                                        Case CPMember.CPOption.SetLcm
                                                            Dim tupleofSet As CPMember = Nothing
                                                            tupleofSet = CPMember.CreateCPSet(itenIHierarchy, IsAllMember, Nothing)
                                                            resultMember = CPMember.CreateTuple(tupleofSet, insItemIHierarchy, IsAllMember)
                                                    End Select

                                                End If

                                                ' resultMember and measureTuple are cleared at the
                                                ' start of each iteration. A CPMember option
                                                ' without a Case leaves both as Nothing, so that
                                                ' item adds nothing.
                                                If Not resultMember Is Nothing Then
                                                    ' BlockListViewItemSelection stays True through the
                                                    ' remaining passes and is cleared only once, after
                                                    ' the loop.
                                                    BlockListViewItemSelection = True

                                                    ' Time-dimension tuples get the task-list icon, and
                                                    ' all others the member icon.
                                                    If resultMember.Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                                                        itemInListView = AddListItem(resultMember.Caption, resultMember, Icon.CHMTasklist)
                                                    Else
                                                        itemInListView = AddListItem(resultMember.Caption, resultMember, Icon.CHMmember)
                                                    End If

                                                    itemInListView.Tag = resultMember

                                                ElseIf Not measureTuple Is Nothing Then
                                                    ' A measure tuple gets the measure icon and is
                                                    ' tagged with itself.
                                                    BlockListViewItemSelection = True
                                                    itemInListView = AddListItem(measureTuple.Caption, measureTuple, Icon.CHMMeasure)
                                                    itemInListView.Tag = measureTuple
                                                End If

                                            Next

                                            ' Whatever the passes added, the list is refreshed and
                                            ' PropertyChanged raised once. The drop then ends even
                                            ' if no pass added a row.
                                            BlockListViewItemSelection = False

                                            ListViewControl.Refresh()

                                            RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                            ListViewSelectItem()

                                            Exit Sub

                                        ElseIf TypeOf itenIHierarchy Is Member AndAlso TypeOf insItemIHierarchy Is Member Then

                                            ' For a Member dropped on a Member of the same
                                            ' hierarchy, the user is asked to choose range or set
                                            ' only when both members are on the same level.
                                            ' Members on different levels go straight to the
                                            ' default set code.
                                            Dim toolBarMember As Member = CType(itenIHierarchy, Member)
                                            Dim droppedMember As Member = CType(insItemIHierarchy, Member)

                                            'urcime ci davame na seba dva levely tej istej dimencie
                                            If toolBarMember.Level.UniqueName = droppedMember.Level.UniqueName Then
                                                'are call renge or set

                                                Dim dialogAccepted As Boolean = False
                                                ' FormMemberDialogsOption is opened in its
                                                ' "SetOrRange" mode, and its Math property is read
                                                ' as the range choice.
                                                Dim setOrRangeDialog As FormMemberDialogsOption = New FormMemberDialogsOption("SetOrRange", "")
                                                setOrRangeDialog.ImageList16 = ImageList16
                                                setOrRangeDialog.ImageList16Olap = ImageList16Olap
                                                setOrRangeDialog.SetButtonIcons()

                                                If Not CPParentForm Is Nothing Then
                                                    CType(setOrRangeDialog, System.Windows.Forms.Form).ShowDialog(CPParentForm)
                                                    CType(setOrRangeDialog, System.Windows.Forms.Control).SendToBack()
                                                    CType(CPParentForm, System.Windows.Forms.Control).BringToFront()
                                                Else
                                                    CType(setOrRangeDialog, System.Windows.Forms.Form).ShowDialog(Me)
                                                    CType(setOrRangeDialog, System.Windows.Forms.Control).SendToBack()
                                                    Me.BringToFront()
                                                End If

                                                Dim isRange As Boolean = False
                                                If setOrRangeDialog.DialogOk Then
                                                    dialogAccepted = True
                                                    isRange = setOrRangeDialog.Math
                                                End If

                                                CType(setOrRangeDialog, System.Windows.Forms.Form).Close()
                                                CType(setOrRangeDialog, System.ComponentModel.Component).Dispose()
                                                setOrRangeDialog = Nothing

                                                ' Cancelling ends the drop. Choosing a set falls
                                                ' through the empty Else to the default set-building
                                                ' code below.
                                                If Not dialogAccepted Then Exit Sub

                                                If isRange Then

                                                    ' < START RANGE DND CHECK >

                                                    Dim droppedRange As New RangeMember(CType(itenIHierarchy, Member), CType(insItemIHierarchy, Member))

                                                    BlockListViewItemSelection = True

                                                    ' The range runs from the target member to the
                                                    ' dropped member, in that order. Time dimensions get
                                                    ' the search-arrow icon, and all others the range
                                                    ' icon.
                                                    If droppedRange.Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                                                        itemInListView = AddListItem(droppedRange.Caption, droppedRange, Icon.CHMTasklistSearchArrow)
                                                    Else
                                                        itemInListView = AddListItem(droppedRange.Caption, droppedRange, Icon.CHMMemberRange)
                                                    End If

                                                    itemInListView.Tag = droppedRange

                                                    BlockListViewItemSelection = False

                                                    ListViewControl.Refresh()

                                                    RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                    ListViewSelectItem()
                                                    Exit Sub

                                                    ' < END RANGE DND CHECK > 

                                                Else
                                                    ' make a set
                                                End If
                                            End If

                                        ElseIf TypeOf itenIHierarchy Is Member AndAlso TypeOf insItemIHierarchy Is CPMember Then

                                            ' For a CPMember dropped on a Member, the drop ends at
                                            ' once if CPmemberIsNotMember is True. A range is
                                            ' offered only when the member's level equals the
                                            ' CPMember's DescendantLevel; on any other level the
                                            ' drop goes to the default set code.
                                            Dim PropertyTooltipMember As Member = CType(itenIHierarchy, Member)
                                            Dim SetOrRangeHolder As CPMember = CType(insItemIHierarchy, CPMember)

                                            If CPmemberIsNotMember(SetOrRangeHolder) Then Exit Sub

                                            If PropertyTooltipMember.Level.UniqueName = SetOrRangeHolder.DescendantLevel.UniqueName Then

                                                ' result is fixed at True, so the set-or-range
                                                ' dialog opens whenever the levels match.
                                                Dim result As Boolean = True

                                                If result = True Then

                                                    ' if they picked range
                                                    Dim dialogAccepted As Boolean = False
                                                    Dim setOrRangeDialog As FormMemberDialogsOption = New FormMemberDialogsOption("SetOrRange", "")

                                                    setOrRangeDialog.ImageList16 = ImageList16
                                                    setOrRangeDialog.ImageList16Olap = ImageList16Olap
                                                    setOrRangeDialog.SetButtonIcons()

                                                    If Not CPParentForm Is Nothing Then
                                                        CType(setOrRangeDialog, System.Windows.Forms.Form).ShowDialog(CPParentForm)
                                                        CType(setOrRangeDialog, System.Windows.Forms.Control).SendToBack()
                                                        CType(CPParentForm, System.Windows.Forms.Control).BringToFront()
                                                    Else
                                                        CType(setOrRangeDialog, System.Windows.Forms.Form).ShowDialog(Me)
                                                        CType(setOrRangeDialog, System.Windows.Forms.Control).SendToBack()
                                                        Me.BringToFront()
                                                    End If

                                                    Dim isRange As Boolean = False
                                                    If setOrRangeDialog.DialogOk Then
                                                        dialogAccepted = True
                                                        isRange = setOrRangeDialog.Math
                                                    End If

                                                    CType(setOrRangeDialog, System.Windows.Forms.Form).Close()
                                                    CType(setOrRangeDialog, System.ComponentModel.Component).Dispose()
                                                    setOrRangeDialog = Nothing

                                                    ' Cancelling ends the drop. Choosing a set, like a
                                                    ' level mismatch, continues to the default
                                                    ' set-building code.
                                                    If Not dialogAccepted Then Exit Sub

                                                    If isRange Then
                                                        ' if they picked range

                                                        Dim RangeTempHolder As CPMember = Nothing
                                                        ' With two arguments, CreateCPRangeMember builds the
                                                        ' range from the target member to the dropped
                                                        ' CPMember.
                                                        RangeTempHolder = CPMember.CreateCPRangeMember(itenIHierarchy, insItemIHierarchy)

                                                        BlockListViewItemSelection = True

                                                        If RangeTempHolder.Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                                                            itemInListView = AddListItem(RangeTempHolder.Caption, RangeTempHolder, Icon.CHMTasklistSearchArrow)
                                                        Else
                                                            itemInListView = AddListItem(RangeTempHolder.Caption, RangeTempHolder, Icon.CHMMemberRange)
                                                        End If

                                                        itemInListView.Tag = RangeTempHolder

                                                        BlockListViewItemSelection = False

                                                        ListViewControl.Refresh()

                                                        RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                        ListViewSelectItem()

                                                        Exit Sub
                                                    End If
                                                End If
                                            End If

                                        ElseIf TypeOf itenIHierarchy Is CPMember AndAlso TypeOf insItemIHierarchy Is Member Then

                                            ' For a Member dropped on a CPMember, the roles are
                                            ' reversed and a Yes/No box replaces the dialog. The
                                            ' range question needs matching levels and a False
                                            ' CPmemberIsNotMember result. Answering No, a level
                                            ' mismatch, or a CPMember that is not a member all
                                            ' fall to the default set code.
                                            Dim PropertyTooltipMember As Member = CType(insItemIHierarchy, Member)
                                            Dim SetOrRangeHolder As CPMember = CType(itenIHierarchy, CPMember)

                                            Dim result As Boolean = CPmemberIsNotMember(SetOrRangeHolder)

                                            If SetOrRangeHolder.DescendantLevel.UniqueName = PropertyTooltipMember.Level.UniqueName AndAlso Not result Then

                                                Dim FirstRowLet As String = My.Resources.CubePlayerLocalization.Z0051_RANGE_OR_SET_1
                                                Dim SecondRowLet As String = My.Resources.CubePlayerLocalization.Z0051_RANGE_OR_SET_2

                                                ' The question places the two captions as "target :
                                                ' dropped" between the two localized text lines.
                                                If MessageBox.Show(FirstRowLet & vbCrLf & vbCrLf & CType(itenIHierarchy, IBaseOlapElement).Caption & " : " & CType(insItemIHierarchy, IBaseOlapElement).Caption & vbCrLf & vbCrLf & _
                                                SecondRowLet & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                                                    Dim RangeTempHolder As CPMember = Nothing
                                                    RangeTempHolder = CPMember.CreateCPRangeMember(itenIHierarchy, insItemIHierarchy)

                                                    BlockListViewItemSelection = True

                                                    If RangeTempHolder.Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                                                        itemInListView = AddListItem(RangeTempHolder.Caption, RangeTempHolder, Icon.CHMTasklistSearchArrow)
                                                    Else
                                                        itemInListView = AddListItem(RangeTempHolder.Caption, RangeTempHolder, Icon.CHMMemberRange)
                                                    End If

                                                    itemInListView.Tag = RangeTempHolder

                                                    BlockListViewItemSelection = False

                                                    ListViewControl.Refresh()

                                                    RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                    ListViewSelectItem()

                                                    Exit Sub

                                                End If
                                            Else
                                                'ARE YOU SURE add to tuple set for instance????
                                            End If

                                        ElseIf TypeOf itenIHierarchy Is CPMember AndAlso TypeOf insItemIHierarchy Is CPMember Then

                                            '1. check for range

                                            Dim tmpFirstDraggedCPMember As CPMember = CType(itenIHierarchy, CPMember)
                                            ' For two CPMembers, the drop ends if either is not a
                                            ' member. Otherwise equal descendant levels let the
                                            ' user turn the pair into a range, and answering No
                                            ' falls to the default set code.
                                            Dim tmpSecondDraggedCPMember As CPMember = CType(insItemIHierarchy, CPMember)

                                            If CPmemberIsNotMember(tmpFirstDraggedCPMember) Or CPmemberIsNotMember(tmpSecondDraggedCPMember) Then
                                                Exit Sub
                                            End If

                                            If tmpFirstDraggedCPMember.DescendantLevel.UniqueName = tmpSecondDraggedCPMember.DescendantLevel.UniqueName Then

                                                Dim FirstRowLet As String = My.Resources.CubePlayerLocalization.Z0051_RANGE_OR_SET_1
                                                Dim SecondRowLet As String = My.Resources.CubePlayerLocalization.Z0051_RANGE_OR_SET_2

                                                If MessageBox.Show(FirstRowLet & vbCrLf & vbCrLf & CType(itenIHierarchy, IBaseOlapElement).Caption & " : " & CType(insItemIHierarchy, IBaseOlapElement).Caption & vbCrLf & vbCrLf & _
                                                SecondRowLet & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                                                    Dim RangeTempHolder As CPMember = Nothing
                                                    RangeTempHolder = CPMember.CreateCPRangeMember(itenIHierarchy, insItemIHierarchy)

                                                    BlockListViewItemSelection = True

                                                    If RangeTempHolder.Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                                                        itemInListView = AddListItem(RangeTempHolder.Caption, RangeTempHolder, Icon.CHMTasklistSearchArrow)
                                                    Else
                                                        itemInListView = AddListItem(RangeTempHolder.Caption, RangeTempHolder, Icon.CHMMemberRange)
                                                    End If

                                                    itemInListView.Tag = RangeTempHolder

                                                    BlockListViewItemSelection = False

                                                    ListViewControl.Refresh()

                                                    RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                                    ListViewSelectItem()

                                                    Exit Sub
                                                End If
                                            End If
                                        End If

                                        'default
                                        If TypeOf itenIHierarchy Is Member Then

                                            ' This is the default for pairs from one hierarchy:
                                            ' CreateSet merges the target with the dropped
                                            ' element. A Member target is passed directly. Ranges,
                                            ' time members, levels, local calculated sets and
                                            ' local calculated members are first wrapped as
                                            ' CPMembers by their factories.
                                            resultMember = CPMember.CreateSet(itenIHierarchy, insItemIHierarchy, IsAllMember)

                                        ElseIf TypeOf itenIHierarchy Is RangeMember Then

                                            Dim cprm As CPMember = Nothing
                                            cprm = Nothing
                                            cprm = CPMember.CreateCPRangeMember(itenIHierarchy)
                                            resultMember = CPMember.CreateSet(cprm, insItemIHierarchy, IsAllMember)

                                        ElseIf TypeOf itenIHierarchy Is TimeMember Then

                                            Dim cpmCloned2 As CPMember = Nothing
                                            cpmCloned2 = Nothing
                                            cpmCloned2 = CPMember.CreateCPTimeMember(itenIHierarchy)
                                            resultMember = CPMember.CreateSet(cpmCloned2, insItemIHierarchy, IsAllMember)

                                        ElseIf TypeOf itenIHierarchy Is Level Then

                                            Dim cpToBeInserted As CPMember = Nothing
                                            cpToBeInserted = Nothing
                                            cpToBeInserted = CPMember.CreateLevel(itenIHierarchy, IsAllMember)
                                            resultMember = CPMember.CreateSet(cpToBeInserted, insItemIHierarchy, IsAllMember)

                                        ElseIf TypeOf itenIHierarchy Is LocalCalculatedSet Then

                                            Dim newLcs As CPMember = Nothing
                                            newLcs = Nothing
                                            newLcs = CPMember.CreateCPSet(itenIHierarchy, IsAllMember, Nothing)
                                            resultMember = CPMember.CreateSet(newLcs, insItemIHierarchy, IsAllMember)

                                        ElseIf TypeOf itenIHierarchy Is LocalCalculatedMember Then

                                            Dim newLcs As CPMember = Nothing
                                            newLcs = Nothing
                                            newLcs = CPMember.CreateCPMemberLCM(itenIHierarchy)
                                            resultMember = CPMember.CreateSet(newLcs, insItemIHierarchy, IsAllMember)

                                        ElseIf TypeOf itenIHierarchy Is CPMember Then

                                            Dim cpmember2 As CPMember = CType(itenIHierarchy, CPMember)

                                            Dim tupleTitleError As String = ""

                                            Select Case cpmember2.CPMemberOption

                                                Case CPMember.CPOption.Tuple

                                                    ' A Tuple target is extended exactly as in the tuple
                                                    ' path above, through a clone or a new CPMember,
                                                    ' followed by CloneTuple_AddToTuple.
                                                    If cpmember2.DoesTupleContainsHierarchy(cpmember2, insItemIHierarchy) Then

                                                        tupleTitleError = cpmember2.HierarchyErrorString

                                                        resultMember = cpmember2.Clone(cpmember2)
                                                        resultMember.CloneTuple_AddToTuple(cpmember2, cpmember2.TupleHierarchiesCount, insItemIHierarchy)

                                                        Dim tupleNewID As String = resultMember.UniqueName

                                                    Else

                                                        resultMember = New CPMember(cpmember2.Parent, True, True)
                                                        resultMember.CloneTuple_AddToTuple(cpmember2, cpmember2.TupleHierarchiesCount, insItemIHierarchy)

                                                    End If

                                                Case CPMember.CPOption.[Set]

                                                    ' Adding to a set requires
                                                    ' DoesSetContainsOnlyOneHierarchy to accept the
                                                    ' inserted element. If it does not, the message
                                                    ' names the inserted element's hierarchy and shows
                                                    ' HierarchyErrorString, and the drop ends.
                                                    If Not cpmember2.DoesSetContainsOnlyOneHierarchy(cpmember2, insItemIHierarchy) Then
                                                        Dim errorMsg As String = cpmember2.HierarchyErrorString
                                                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z0041_TUPLE_H_EXISTS & ":" & vbCrLf & vbCrLf &
                                                            Space(10) & insItemIHierarchy.Heirarchy.UniqueName & vbCrLf & vbCrLf &
                                                            My.Resources.CubePlayerLocalization.Z0041_TUPLE_H_EXISTS_1 & ". " &
                                                            My.Resources.CubePlayerLocalization.Z0041_TUPLE_H_EXISTS_2 & "." & vbCrLf &
                                                            My.Resources.CubePlayerLocalization.Z0041_TUPLE_H_EXISTS_3 &
                                                            ":" & vbCrLf & vbCrLf & errorMsg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                                        Exit Sub
                                                    End If

                                                    ' The new set is a fresh CPMember on the same
                                                    ' Parent. CloneSet_AddToSet receives the original
                                                    ' set, the count of its TupleMembersStrings and the
                                                    ' inserted element.
                                                    resultMember = New CPMember(cpmember2.Parent, True, True)
                                                    resultMember.CloneSet_AddToSet(cpmember2, cpmember2.TupleMembersStrings.Count, insItemIHierarchy)

                                                Case CPMember.CPOption.Ranged, _
                                                CPMember.CPOption.PeriodTodateNextMember, _
                                                CPMember.CPOption.PeriodTodatePreviousMember, _
                                                CPMember.CPOption.ClosingPeriod, _
                                                CPMember.CPOption.OpeningPeriod, _
                                                CPMember.CPOption.PeriodTodateMember, _
                                                CPMember.CPOption.Previousmember, _
                                                CPMember.CPOption.NextMember

                                                    ' Range, period and navigation options are merged by
                                                    ' CreateSet. An option with no Case here, such as
                                                    ' SetLcm, Level or Parallelperiod, leaves
                                                    ' resultMember Nothing. No row is added then, and
                                                    ' the method goes on to the catalog-file check and
                                                    ' the later paths.
                                                    resultMember = CPMember.CreateSet(itenIHierarchy, insItemIHierarchy, IsAllMember)

                                            End Select

                                        End If

                                        If Not resultMember Is Nothing Then
                                            BlockListViewItemSelection = True

                                            ' SetLcm results get the ellipsis icon in any
                                            ' dimension. Other results get the task-list icon in a
                                            ' time dimension and the member icon elsewhere.
                                            If resultMember.Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                                                If resultMember.CPMemberOption = CPMember.CPOption.SetLcm Then
                                                    itemInListView = AddListItem(resultMember.Caption, resultMember, Icon.CourierElipse16)
                                                Else
                                                    itemInListView = AddListItem(resultMember.Caption, resultMember, Icon.CHMTasklist)
                                                End If
                                            Else
                                                If resultMember.CPMemberOption = CPMember.CPOption.SetLcm Then
                                                    itemInListView = AddListItem(resultMember.Caption, resultMember, Icon.CourierElipse16)
                                                Else
                                                    itemInListView = AddListItem(resultMember.Caption, resultMember, Icon.CHMmember)
                                                End If
                                            End If
                                            itemInListView.Tag = resultMember

                                            BlockListViewItemSelection = False

                                            ListViewControl.Refresh()

                                            RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                                            ListViewSelectItem()

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If
                Else

                End If

                ' Reached when combining was skipped or did not apply. A catalog file carries its
                ' path in a Location property, read through Poly.GetPropertyValue. That path goes
                ' to DropItemOnListView and the drop ends.
                If e.Data.GetDataPresent("GarroTix.CubePlayer.Viewer.CPCatalogFile") Then

                    Dim data As Object = e.Data.GetData("GarroTix.CubePlayer.Viewer.CPCatalogFile")
                    Dim filelocal As String = GarroTix.Orion.Poly.GetPropertyValue(data, "Location").ToString()
                    DropItemOnListView(filelocal, True)
                    Exit Sub
                End If

                ' A drop whose sender is not a ListView always ends in this block. The only case
                ' that acts is a list row dropped on ToolButtonDelete, which calls _do_delete with
                ' the control that owns the dragged row's list.
                If TypeOf sender IsNot ListView Then

                    If sender Is ToolButtonDelete Then
                        If e.Data.GetDataPresent(GetType(System.Windows.Forms.ListViewItem).FullName) Then

                            itemInToolBar = CType(e.Data.GetData(GetType(System.Windows.Forms.ListViewItem).FullName), System.Windows.Forms.ListViewItem)

                            ' The dragged row's list view must sit directly inside a
                            ' QueryDesignerDataSource. Otherwise the cast throws, and the outer
                            ' Catch sends the drop to InsertMsg.
                            Dim propertygrid As QueryDesignerDataSource = CType(itemInToolBar.ListView.Parent, QueryDesignerDataSource)

                            Me._do_delete(propertygrid)

                        End If

                    End If

                    Exit Sub

                ElseIf e.Data.GetDataPresent(GetType(System.Windows.Forms.ListViewItem).FullName) Then
                    ' A list row dropped on a list. Comparing the two list views by GetHashCode
                    ' separates a drop within this list from a drag between two lists.
                    Dim pt2 As Point = ListViewControl.PointToClient(New Point(e.X, e.Y))

                    itemInToolBar = CType(e.Data.GetData(GetType(System.Windows.Forms.ListViewItem).FullName), System.Windows.Forms.ListViewItem)

                    If itemInToolBar.ListView.GetHashCode() = ListViewControl.GetHashCode() Then
                        itemInListView = ListViewControl.GetItemAt(pt2.X, pt2.Y)
                        Try
                            If Not itemInListView Is Nothing Then

                                Dim itemOldSelected As Boolean = False

                                ' If the dragged row is among the current selection, InsertItems
                                ' handles every selected row; otherwise InsertItem handles only
                                ' the dragged row. In both cases the target row is passed along,
                                ' and a failure is swallowed without reaching InsertMsg.
                                For Each selectedItem As ListViewItem In ListViewControl.SelectedItems
                                    If selectedItem.Index = itemInToolBar.Index Then
                                        itemOldSelected = True
                                        Exit For
                                    End If
                                Next

                                Try
                                    If Not itemOldSelected Then
                                        ' klasicky postup
                                        InsertItem(itemInToolBar, itemInListView)
                                    Else
                                        ' drag & drop treba pridat vsetky selectovane itemy od itemintbolbar  a s danym indexom itemInListView
                                        InsertItems(itemInToolBar, itemInListView)
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                        Catch ex As Exception
                            Dim criticalErrorSafety As Integer = 0
                        End Try
                    Else

                        ' Between lists, only a Move effect acts, and the source control is asked
                        ' to move its dimension toward this list's role. Row from column or filter
                        ' gives DimensionMoveToRow. Column from row or filter gives
                        ' DimensionMoveToColumn. Filter from row or column gives
                        ' DimensionMoveToFilter. Two lists of the same type do nothing.
                        If e.Effect = DragDropEffects.Move Then

                            Dim sourceListView As System.Windows.Forms.ListView = itemInToolBar.ListView
                            Dim propertygrid As QueryDesignerDataSource = CType(sourceListView.Parent, QueryDesignerDataSource)

                            If mvarDataType = DataTypeEnum.RowData AndAlso propertygrid.DataType = DataTypeEnum.ColumnData Then
                                propertygrid.MoveDimension(PropertyEnum.DimensionMoveToRow)
                            ElseIf mvarDataType = DataTypeEnum.ColumnData AndAlso propertygrid.DataType = DataTypeEnum.RowData Then
                                propertygrid.MoveDimension(PropertyEnum.DimensionMoveToColumn)
                            ElseIf mvarDataType = DataTypeEnum.ColumnData AndAlso propertygrid.DataType = DataTypeEnum.FilterData Then
                                propertygrid.MoveDimension(PropertyEnum.DimensionMoveToColumn)
                            ElseIf mvarDataType = DataTypeEnum.RowData AndAlso propertygrid.DataType = DataTypeEnum.FilterData Then
                                propertygrid.MoveDimension(PropertyEnum.DimensionMoveToRow)
                            ElseIf mvarDataType = DataTypeEnum.FilterData AndAlso propertygrid.DataType = DataTypeEnum.RowData Then
                                propertygrid.MoveDimension(PropertyEnum.DimensionMoveToFilter)
                            ElseIf mvarDataType = DataTypeEnum.FilterData AndAlso propertygrid.DataType = DataTypeEnum.ColumnData Then
                                propertygrid.MoveDimension(PropertyEnum.DimensionMoveToFilter)
                            End If

                        End If

                    End If

                    ' A dragged list row always ends here, whether or not anything was inserted or
                    ' moved, so it never reaches InsertMsg.
                    Exit Sub

                ElseIf ListViewControl.Items.Count > 0 Then
                    ' Any other drop on a non-empty list may extend the row under the cursor in
                    ' place. No row under the cursor, or a row without a Tag, goes to InsertMsg
                    ' and the dropped data is added the usual way.
                    Dim pt2 As Point = ListViewControl.PointToClient(New Point(e.X, e.Y))
                    itemInListView = ListViewControl.GetItemAt(pt2.X, pt2.Y)

                    If itemInListView Is Nothing Then GoTo InsertMsg
                    If itemInListView.Tag Is Nothing Then GoTo InsertMsg

                    ' Types are compared exactly, so only a tag whose runtime type is Member
                    ' itself becomes a range. The dropped object read under mvarFormatString must
                    ' likewise be exactly a Member.
                    If itemInListView.Tag.GetType Is GetType(Member) = True Then

                        Dim changeItTo As Member = CType(itemInListView.Tag, Member)

                        If changeItTo Is Nothing Then GoTo InsertMsg

                        Dim itemFormat As Object = e.Data.GetData(mvarFormatString)
                        If itemFormat Is Nothing Then GoTo InsertMsg
                        If itemFormat.GetType IsNot GetType(Member) Then GoTo InsertMsg

                        Dim sourceMember As Member
                        If TypeOf itemFormat Is Member Then
                            sourceMember = CType(itemFormat, Member)
                        Else
                            Dim memberZ As Member = New Member(changeItTo.Level)
                            memberZ.UniqueName = "null"
                            memberZ.Caption = ">>>"
                            memberZ.MemberCaption = ">>>"
                            sourceMember = memberZ
                        End If

                        ' The range runs from the existing member to the dropped one. If IsValid
                        ' is False nothing changes, execution leaves the If chain, and InsertMsg
                        ' adds the dropped member as a new row instead.
                        Dim memberRange As RangeMember = New RangeMember(changeItTo, sourceMember)

                        If memberRange.IsValid Then
                            ' The row is updated in place, not re-added. It gets the range icon,
                            ' or the search-arrow icon for a time dimension, and takes the range's
                            ' caption as its text and the range as its Tag.
                            itemInListView.ImageIndex = Icon.CHMMemberRange
                            If memberRange.Dimension.IsTimeDimension Then
                                itemInListView.ImageIndex = Icon.CHMTasklistSearchArrow
                            End If

                            itemInListView.Text = memberRange.Caption
                            itemInListView.Tag = memberRange

                            RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                            ListViewSelectItem()
                            Exit Sub
                        End If

                    ElseIf itemInListView.Tag.GetType Is GetType(RangeMember) = True Then

                        ' A row tagged exactly with a RangeMember keeps its start member and takes
                        ' the dropped Member as its new end. An invalid new range leaves the row
                        ' unchanged and sends the drop to InsertMsg.
                        Dim changeItTo As RangeMember = CType(itemInListView.Tag, RangeMember)

                        Dim startMember As Member = changeItTo.StartMember
                        Dim endMember As Member = changeItTo.EndMember
                        Dim ObjeConstr As Object
                        ObjeConstr = e.Data.GetData(mvarFormatString)

                        If ObjeConstr Is Nothing Then GoTo InsertMsg
                        If ObjeConstr.GetType IsNot GetType(Member) Then GoTo InsertMsg

                        Dim objeConsttMember As Member = CType(ObjeConstr, Member)
                        Dim newRangeMember As RangeMember = New RangeMember(startMember, objeConsttMember)

                        If newRangeMember.IsValid Then
                            itemInListView.ImageIndex = Icon.CHMMemberRange
                            If newRangeMember.Dimension.IsTimeDimension Then
                                itemInListView.ImageIndex = Icon.CHMTasklistSearchArrow
                            End If

                            itemInListView.Text = newRangeMember.Caption
                            itemInListView.Tag = newRangeMember

                            RaiseEvent PropertyChanged(Me, PropertyEnum.Empthy, Nothing)
                            ListViewSelectItem()
                            Exit Sub
                        End If

                    Else
                        ' Tags of any other runtime type, including types derived from Member or
                        ' RangeMember, go to InsertMsg.
                        GoTo InsertMsg
                    End If
                End If

            Catch exx As Exception
            End Try

' InsertMsg is reached through the GoTo jumps, after any swallowed exception, after a drop on an
' empty list, and when an in-place range turns out invalid. Both calls to DropItemOnListView in
' this method pass True as the second argument.
InsertMsg:
            ' The object stored under mvarFormatString is handed to DropItemOnListView, which
            ' takes over whatever the paths above did not handle.
            DropItemOnListView(e.Data.GetData(mvarFormatString), True)

        End Sub

#End Region

    End Class

End Namespace
