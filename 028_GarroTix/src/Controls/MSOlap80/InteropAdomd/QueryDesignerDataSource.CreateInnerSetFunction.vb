' Wraps a cube object picked from a context menu in an inner set function and adds the wrapped
' object to the designer's list view. The handler reads the object from the Tag of the clicked
' item's owner menu item and opens a modal FormOlapInnerFunctionSelector to build the function. It
' then branches on the exact runtime type of that object to build a CPLevel or CPMember carrying
' the function. In a branch, an existing list entry for the same source object, matched by
' ObjectID, is unchecked and marked not included, and the wrapper is appended as a new entry
' before PropertyChanged reports MemberAdded. A branch opens a list update with BeginUpdate before
' its duplicate scan, and the tail closes it with EndUpdate after selecting the new entry.
Imports SC = System.ComponentModel

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd


Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView


#Region " Private Properties "


    ''' <summary>
    ''' Event handler for a ToolStripMenuItem whose Text names the inner function and whose
    ''' OwnerItem.Tag holds the object to wrap. A Nothing sender, another sender type, an empty
    ''' Text, or a missing owner or Tag ends the handler before any dialog opens or the list
    ''' changes.
    ''' </summary>
    Private Sub OnMenuCreateInnerSetFunction(ByVal sender As Object, _
        ByVal e As System.EventArgs)

        If sender Is Nothing Then
                Exit Sub
            End If
            ' The test compares exact runtime types, so a subclass of ToolStripMenuItem is turned
            ' away here as well.
            If sender.GetType IsNot GetType(ToolStripMenuItem) Then
                Exit Sub
            End If

            ' Shared by every branch. It serves as the For Each variable in the duplicate scan, is
            ' then replaced by the item AddListItem returns, and is read after the branches to
            ' decide what to select. A branch that catches an error resets it to Nothing.
            Dim newMemberListItem As ListViewItem = Nothing

            Dim menu As ToolStripMenuItem
            menu = DirectCast(sender, ToolStripMenuItem)
            If menu Is Nothing Then
                Exit Sub
            End If
            ' The menu Text is used twice below, as the function argument to the selector form and
            ' as its initial name, so an empty Text stops here.
            If menu.Text = "" Then
                Exit Sub
            End If
            If menu.OwnerItem Is Nothing Then
                Exit Sub
            End If
            ' The owner's Tag is the object the function is built around; without it there is
            ' nothing to wrap.
            If menu.OwnerItem.Tag Is Nothing Then
                Exit Sub
            End If
            Dim CurrentHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = Nothing
            ' The cast is tried on any Tag. When the Tag does not implement IHierarchy, the
            ' exception is swallowed and CurrentHierarchy stays Nothing. The form then receives
            ' Nothing as the hierarchy unique name, and the command goes on.
            Try
                CurrentHierarchy = DirectCast(menu.OwnerItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)
            Catch ex As Exception

            End Try
            Dim WithMemberHierarchyUN As String = Nothing
            If CurrentHierarchy IsNot Nothing Then
                ' Only the UniqueName of the Heirarchy property is passed on, to the selector
                ' form.
                WithMemberHierarchyUN = CurrentHierarchy.Heirarchy.UniqueName
            End If

            Dim NewInnerSetFunction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunction = Nothing
            Dim CurrentMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = Nothing
            ' Without a parent form, no measure is looked up and the selector receives Nothing.
            ' The same guard protects the QTR assignment and the BringToFront call further down.
            If CPParentForm Is Nothing = False Then
                CurrentMeasure = CheckForMeasureInFunctions(CPParentForm.QueryDesigner)
            End If
            ' Runs before the selector is built; the form then receives Me.DesignerClipboard as
            ' its last constructor argument.
            OnMenuCheckClipboard_External(Me, Nothing)

            ' The cube comes from mvarQueryDesigner, while the measure above was looked up through
            ' CPParentForm.QueryDesigner. The hierarchy unique name and the measure may both be
            ' Nothing here.
            Dim newForm As New FormOlapInnerFunctionSelector(mvarQueryDesigner.Cube, menu.Text, "DESIGNER", WithMemberHierarchyUN, CurrentMeasure, False, False, False, Me.DesignerClipboard)


            If CPParentForm Is Nothing = False Then
                newForm.QTR = CPParentForm.QueryTableResult
            End If
            newForm.ImageList16 = Me.ImageList16
            newForm.ImageList16Olap = Me.ImageList16Olap

            ' SetButtonIcons and InitColors run only after both image lists have been set on the
            ' form.
            newForm.SetButtonIcons()
            newForm.InitColors()

            newForm.txtName.Text = menu.Text

            ' Modal, with this control as owner; execution resumes here only after the dialog
            ' closes.
            newForm.ShowDialog(Me)

            ' After the dialog closes, the form is sent back and the parent form is brought to the
            ' front, so the parent is shown above it.
            newForm.SendToBack()
            If CPParentForm Is Nothing = False Then
                CPParentForm.BringToFront()
            End If

            ' The result is taken before Close and Dispose. Once newForm is set to Nothing, the
            ' function can be reached only through NewInnerSetFunction.
            If newForm.DialogOk = True Then
                NewInnerSetFunction = newForm.CPInnerFunction
            End If
            newForm.Close()
            newForm.Dispose()
            newForm = Nothing

            ' A cancelled dialog, or one that returns no function, ends the handler here with the
            ' list unchanged.
            If NewInnerSetFunction Is Nothing = True Then
                Exit Sub
            End If

            ' Fixed at True, so each ElseIf below is entered exactly when its GetType test is
            ' True, that is when the Tag's runtime type is exactly that class. A subclass matches
            ' none of the branches, and the handler falls through to the selection tail with
            ' nothing added.
            Dim isLClevelMember As Boolean = True

            If isLClevelMember = (menu.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)) Then
                Try
                    'creating a CP localMember
                    Dim newLevel As Level
                    Dim newCPItem As CPLevel
                    newLevel = DirectCast(menu.OwnerItem.Tag, Level)
                    ' The Level is wrapped in a new CPLevel that carries the chosen function. The
                    ' source Level itself stays in the menu item's Tag and is what the duplicate
                    ' scan compares against.
                    newCPItem = New CPLevel(newLevel, True, True)
                    newCPItem.CPInnerFunction = NewInnerSetFunction

                    Dim SetID As String = newCPItem.Heirarchy.UniqueName.ToString
                    Dim SetCaption As String = newCPItem.Caption

                    'check if member is already in the list
                    Dim ItemAlreadyExists As Boolean = False

                    ' Starts a batched list update. The matching EndUpdate is the last statement
                    ' of the handler, after the new entry is selected.
                    ListViewControl.BeginUpdate()

                    ' Only entries whose Tag is exactly a Level are compared, by ObjectID, with
                    ' the menu's Level. Entries added by this handler carry a CPLevel Tag, so
                    ' wrapping the same Level a second time does not match the first wrapped entry
                    ' and appends another one.
                    For Each newMemberListItem In ListViewControl.Items
                        If Not newMemberListItem.Tag Is Nothing Then
                            If newMemberListItem.Tag.GetType Is GetType(Level) Then
                                If DirectCast(newMemberListItem.Tag, Level).ObjectID.Equals(DirectCast(menu.OwnerItem.Tag, Level).ObjectID) Then
                                    ItemAlreadyExists = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' After Exit For, the loop variable still refers to the matching entry, which
                    ' is what gets unchecked here. The entry stays in the list, and its source
                    ' object is marked not included.
                    If ItemAlreadyExists = True Then
                        If newMemberListItem Is Nothing Then
                        Else
                            'Removing the level from the selection
                            'Now we remove it from the query
                            BlocCheckedChange = True
                            ' BlocCheckedChange was set just above and is cleared right after, so
                            ' it is True only while this entry is unchecked and IsIncluded is
                            ' changed; code that reads it during that change sees it set.
                            newMemberListItem.Checked = False
                            DirectCast(menu.OwnerItem.Tag, Level).IsIncluded = False
                            BlocCheckedChange = False
                        End If
                    End If
                    'Changing the icon for the inner set
                    newMemberListItem = Me.AddListItem(newCPItem.Caption, newCPItem, 60)

                    ' The event follows AddListItem, so listeners see the wrapped entry already in
                    ' the list. Every branch raises MemberAdded with Nothing as the value.
                    RaiseEvent PropertyChanged(Me, PropertyEnum.MemberAdded, Nothing)

                Catch ex As Exception
                    ' Clearing the item makes the tail fall back to ListViewSelectItem. Because
                    ' the exception is handled here, the tail's EndUpdate still runs after a
                    ' failure that comes after BeginUpdate.
                    newMemberListItem = Nothing
                    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ElseIf isLClevelMember = (menu.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)) Then
                Try
                    'creating a CP localMember
                    Dim newCPTimeMember As CPMember

                    Dim newCPItem As CPMember

                    ' CreateCPTimeMember converts the TimeMember into a CPMember, which becomes
                    ' the inner member of a second CPMember built on its Parent. The function and
                    ' option are set on that outer wrapper, not on the converted member.
                    newCPTimeMember = CPMember.CreateCPTimeMember(DirectCast(menu.OwnerItem.Tag, TimeMember))
                    newCPItem = newCPTimeMember
                    newCPItem = New CPMember(newCPTimeMember.Parent, newCPItem, True, True)
                    newCPItem.CPInnerFunction = NewInnerSetFunction
                    ' FunctionOnMember is set on every CPMember wrapper built in this handler; the
                    ' two CPLevel branches set only CPInnerFunction.
                    newCPItem.CPMemberOption = (CPMember.CPOption.FunctionOnMember)

                    'check if member is already in the list
                    Dim ItemAlreadyExists As Boolean = False

                    ListViewControl.BeginUpdate()

                    For Each newMemberListItem In ListViewControl.Items
                        If Not newMemberListItem.Tag Is Nothing Then
                            ' Same duplicate rule as the Level branch, limited to entries whose
                            ' Tag is exactly a TimeMember.
                            If newMemberListItem.Tag.GetType Is GetType(TimeMember) Then
                                If DirectCast(newMemberListItem.Tag, TimeMember).ObjectID.Equals(DirectCast(menu.OwnerItem.Tag, TimeMember).ObjectID) Then
                                    ItemAlreadyExists = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If ItemAlreadyExists = True Then
                        If newMemberListItem Is Nothing Then
                        Else
                            'Removing the level from the selection
                            'Now we remove it from the query
                            BlocCheckedChange = True
                            newMemberListItem.Checked = False
                            DirectCast(menu.OwnerItem.Tag, TimeMember).IsIncluded = False
                            BlocCheckedChange = False
                        End If
                    End If
                    'Changing the icon for the inner set
                    newMemberListItem = Me.AddListItem(newCPItem.Caption, newCPItem, 60)

                    RaiseEvent PropertyChanged(Me, PropertyEnum.MemberAdded, Nothing)

                Catch ex As Exception
                    newMemberListItem = Nothing
                    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ElseIf isLClevelMember = (menu.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)) Then
                Try
                    'creating a CP localMember
                    Dim newRangeMember As RangeMember
                    Dim newCPRangeMember As CPMember

                    Dim newCPItem As CPMember

                    ' Built the same two-layer way as the time member, through
                    ' CreateCPRangeMember, with the result wrapped again on its Parent.
                    newCPRangeMember = CPMember.CreateCPRangeMember(DirectCast(menu.OwnerItem.Tag, RangeMember))
                    newCPItem = newCPRangeMember
                    newCPItem = New CPMember(newCPRangeMember.Parent, newCPItem, True, True)
                    newCPItem.CPInnerFunction = NewInnerSetFunction
                    newCPItem.CPMemberOption = (CPMember.CPOption.FunctionOnMember)

                    'check if member is already in the list
                    Dim ItemAlreadyExists As Boolean = False

                    ListViewControl.BeginUpdate()

                    For Each newMemberListItem In ListViewControl.Items
                        If Not newMemberListItem.Tag Is Nothing Then
                            ' Matches only entries tagged with a RangeMember, compared by ObjectID
                            ' with the menu's RangeMember.
                            If newMemberListItem.Tag.GetType Is GetType(RangeMember) Then
                                If DirectCast(newMemberListItem.Tag, RangeMember).ObjectID.Equals(DirectCast(menu.OwnerItem.Tag, RangeMember).ObjectID) Then
                                    ItemAlreadyExists = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If ItemAlreadyExists = True Then
                        If newMemberListItem Is Nothing Then
                        Else
                            'Removing the level from the selection
                            'Now we remove it from the query
                            BlocCheckedChange = True
                            newMemberListItem.Checked = False
                            DirectCast(menu.OwnerItem.Tag, RangeMember).IsIncluded = False
                            BlocCheckedChange = False
                        End If
                    End If
                    'Changing the icon for the inner set
                    newMemberListItem = Me.AddListItem(newCPItem.Caption, newCPItem, 60)

                    RaiseEvent PropertyChanged(Me, PropertyEnum.MemberAdded, Nothing)

                Catch ex As Exception
                    newMemberListItem = Nothing
                    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ElseIf isLClevelMember = (menu.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)) Then
                Try
                    'creating a CP localMember
                    Dim newMember As Member = CType(menu.OwnerItem.Tag, Member)
                    ' A plain Member is wrapped directly in one CPMember, with no conversion step
                    ' as in the time and range branches.
                    Dim newCPMember As New CPMember(newMember, True, True)
                    newCPMember.CPInnerFunction = NewInnerSetFunction
                    newCPMember.CPMemberOption = CPMember.CPOption.FunctionOnMember

                    Dim SetID As String = newCPMember.Heirarchy.UniqueName.ToString

                    'check if member is already in the list
                    Dim ItemAlreadyExists As Boolean = False

                    ListViewControl.BeginUpdate()

                    For Each newMemberListItem In ListViewControl.Items
                        If Not newMemberListItem.Tag Is Nothing Then
                            ' The comparison uses the exact Member type, so entries tagged with
                            ' CPMember or other member classes are not treated as duplicates here.
                            If newMemberListItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                                If DirectCast(newMemberListItem.Tag, Member).ObjectID.Equals(DirectCast(menu.OwnerItem.Tag, Member).ObjectID) Then
                                    ItemAlreadyExists = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If ItemAlreadyExists = True Then
                        If newMemberListItem Is Nothing Then
                        Else
                            'Removing the level from the selection
                            'Now we remove it from the query
                            BlocCheckedChange = True
                            newMemberListItem.Checked = False
                            DirectCast(menu.OwnerItem.Tag, Member).IsIncluded = False
                            BlocCheckedChange = False
                        End If
                    End If
                    'Changing the icon for the inner set
                    newMemberListItem = Me.AddListItem(newCPMember.Caption, newCPMember, 60)

                    RaiseEvent PropertyChanged(Me, PropertyEnum.MemberAdded, Nothing)


                Catch ex As Exception
                    newMemberListItem = Nothing
                    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ElseIf isLClevelMember = (menu.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)) Then
                Try
                    'creating a CP Localset
                    Dim newLCSet As LocalCalculatedSet = CType(menu.OwnerItem.Tag, LocalCalculatedSet)
                    Dim newCPSet As CPMember = Nothing
                    ' CreateCPSet receives the class's IsAllMember value, which is passed again to
                    ' the outer CPMember constructor in place of the True used by the member
                    ' branches.
                    newCPSet = CPMember.CreateCPSet(newLCSet, IsAllMember, Nothing)
                    Dim newCPMember As CPMember = Nothing
                    newCPMember = New CPMember(newCPSet.Parent, newCPSet, IsAllMember, True)
                    newCPMember.CPMemberOption = CPMember.CPOption.FunctionOnMember
                    Dim SetID As String = newCPMember.UniqueName
                    Dim SetCaption As String = newCPSet.Caption
                    newCPMember.CPInnerFunction = NewInnerSetFunction
                    ' The tuple captions, the dimension, hierarchy and member names and unique
                    ' names, and the WITH MEMBER expressions are assigned one by one from the
                    ' converted set to the outer wrapper that goes into the list.
                    newCPMember.TupleCaption = newCPSet.TupleCaption
                    newCPMember.TupleCaptionStrings = newCPSet.TupleCaptionStrings
                    newCPMember.TupleDimensionsStrings = newCPSet.TupleDimensionsStrings
                    newCPMember.TupleDimensionsUN = newCPSet.TupleDimensionsUN
                    newCPMember.TupleHierarchiesStrings = newCPSet.TupleHierarchiesStrings
                    newCPMember.TupleHierarchiesUN = newCPSet.TupleHierarchiesUN
                    newCPMember.TupleMembersStrings = newCPSet.TupleMembersStrings
                    newCPMember.TupleMembersUN = newCPSet.TupleMembersUN
                    newCPMember.TupleWithMemberExpression = newCPSet.TupleWithMemberExpression
                    newCPMember.TupleWithMemberExpressionStrings = newCPSet.TupleWithMemberExpressionStrings

                    'check if member is already in the list
                    Dim ItemAlreadyExists As Boolean = False

                    ListViewControl.BeginUpdate()

                    For Each newMemberListItem In ListViewControl.Items
                        If Not newMemberListItem.Tag Is Nothing Then
                            ' Duplicates are sought only among entries tagged with a
                            ' LocalCalculatedSet, by ObjectID.
                            If newMemberListItem.Tag.GetType Is GetType(LocalCalculatedSet) Then
                                If DirectCast(newMemberListItem.Tag, LocalCalculatedSet).ObjectID.Equals(DirectCast(menu.OwnerItem.Tag, LocalCalculatedSet).ObjectID) Then
                                    ItemAlreadyExists = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If ItemAlreadyExists = True Then
                        If newMemberListItem Is Nothing Then
                        Else
                            'Removing the localset from the selection
                            'Now we remove it from the query
                            BlocCheckedChange = True
                            newMemberListItem.Checked = False
                            DirectCast(menu.OwnerItem.Tag, LocalCalculatedSet).IsIncluded = False
                            BlocCheckedChange = False
                        End If
                    End If
                    'Changing the icon for the inner set
                    newMemberListItem = Me.AddListItem(newCPMember.Caption, newCPMember, 60)

                    RaiseEvent PropertyChanged(Me, PropertyEnum.MemberAdded, Nothing)

                Catch ex As Exception
                    newMemberListItem = Nothing
                    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ElseIf isLClevelMember = (menu.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)) Then
                Try
                    'creating a CP Localset
                    Dim newLCSet As NamedSet = CType(menu.OwnerItem.Tag, NamedSet)
                    Dim newCPSet As CPMember = Nothing
                    ' Same construction as the local calculated set branch; a NamedSet goes
                    ' through the same CreateCPSet call and tuple assignments.
                    newCPSet = CPMember.CreateCPSet(newLCSet, IsAllMember, Nothing)
                    Dim newCPMember As CPMember = Nothing
                    newCPMember = New CPMember(newCPSet.Parent, newCPSet, IsAllMember, True)
                    newCPMember.CPMemberOption = CPMember.CPOption.FunctionOnMember
                    Dim SetID As String = newCPMember.UniqueName
                    Dim SetCaption As String = newCPSet.Caption
                    newCPMember.CPInnerFunction = NewInnerSetFunction
                    newCPMember.TupleCaption = newCPSet.TupleCaption
                    newCPMember.TupleCaptionStrings = newCPSet.TupleCaptionStrings
                    newCPMember.TupleDimensionsStrings = newCPSet.TupleDimensionsStrings
                    newCPMember.TupleDimensionsUN = newCPSet.TupleDimensionsUN
                    newCPMember.TupleHierarchiesStrings = newCPSet.TupleHierarchiesStrings
                    newCPMember.TupleHierarchiesUN = newCPSet.TupleHierarchiesUN
                    newCPMember.TupleMembersStrings = newCPSet.TupleMembersStrings
                    newCPMember.TupleMembersUN = newCPSet.TupleMembersUN
                    newCPMember.TupleWithMemberExpression = newCPSet.TupleWithMemberExpression
                    newCPMember.TupleWithMemberExpressionStrings = newCPSet.TupleWithMemberExpressionStrings

                    'check if member is already in the list
                    Dim ItemAlreadyExists As Boolean = False

                    ListViewControl.BeginUpdate()

                    For Each newMemberListItem In ListViewControl.Items
                        If Not newMemberListItem.Tag Is Nothing Then
                            ' Only entries tagged exactly with a NamedSet are compared.
                            If newMemberListItem.Tag.GetType Is GetType(NamedSet) Then
                                If DirectCast(newMemberListItem.Tag, NamedSet).ObjectID.Equals(DirectCast(menu.OwnerItem.Tag, NamedSet).ObjectID) Then
                                    ItemAlreadyExists = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If ItemAlreadyExists = True Then
                        If newMemberListItem Is Nothing Then
                        Else
                            'Removing the localset from the selection
                            'Now we remove it from the query
                            BlocCheckedChange = True
                            newMemberListItem.Checked = False
                            DirectCast(menu.OwnerItem.Tag, NamedSet).IsIncluded = False
                            BlocCheckedChange = False
                        End If
                    End If
                    'Changing the icon for the inner set
                    newMemberListItem = Me.AddListItem(newCPMember.Caption, newCPMember, 60)

                    RaiseEvent PropertyChanged(Me, PropertyEnum.MemberAdded, Nothing)

                Catch ex As Exception
                    newMemberListItem = Nothing
                    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ElseIf isLClevelMember = (menu.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)) Then
                Try
                    'creating a CP localMember
                    Dim newLevel As CPLevel
                    Dim newCPItem As CPLevel
                    newLevel = DirectCast(menu.OwnerItem.Tag, CPLevel)
                    ' A CPLevel taken from the menu is itself wrapped in a new CPLevel that
                    ' carries the chosen function.
                    newCPItem = New CPLevel(newLevel, True, True)
                    newCPItem.CPInnerFunction = NewInnerSetFunction

                    'check if member is already in the list
                    Dim ItemAlreadyExists As Boolean = True

                    ' ItemAlreadyExists starts True, so a wrapper with an empty UniqueName counts
                    ' as present and the handler exits. Otherwise IsItemPresent decides, with an
                    ' empty first argument and the wrapper's UniqueName.
                    If Not newCPItem.UniqueName = "" Then
                        ItemAlreadyExists = IsItemPresent("", newCPItem.UniqueName)
                    End If

                    If ItemAlreadyExists = True Then
                        ' This exit comes before BeginUpdate and skips the tail, so nothing is
                        ' added, unchecked or selected.
                        Exit Sub
                    End If

                    ' Reset so the ObjectID scan below starts from False, as in the other
                    ' branches.
                    ItemAlreadyExists = False
                    ListViewControl.BeginUpdate()

                    For Each newMemberListItem In ListViewControl.Items
                        If Not newMemberListItem.Tag Is Nothing Then
                            If newMemberListItem.Tag.GetType Is GetType(CPLevel) Then
                                If DirectCast(newMemberListItem.Tag, CPLevel).ObjectID.Equals(DirectCast(menu.OwnerItem.Tag, CPLevel).ObjectID) Then
                                    ItemAlreadyExists = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If ItemAlreadyExists = True Then
                        If newMemberListItem Is Nothing Then
                        Else
                            'Removing the level from the selection
                            'Now we remove it from the query
                            BlocCheckedChange = True
                            newMemberListItem.Checked = False
                            DirectCast(menu.OwnerItem.Tag, CPLevel).IsIncluded = False
                            BlocCheckedChange = False
                        End If
                    End If
                    'Changing the icon for the inner set
                    newMemberListItem = Me.AddListItem(newCPItem.Caption, newCPItem, 60)

                    RaiseEvent PropertyChanged(Me, PropertyEnum.MemberAdded, Nothing)

                Catch ex As Exception
                    newMemberListItem = Nothing
                    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ElseIf isLClevelMember = (menu.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)) Then
                Try
                    'creating a CP localMember
                    Dim newMember As CPMember = CType(menu.OwnerItem.Tag, CPMember)
                    ' The source CPMember becomes the inner member of a new CPMember on the same
                    ' Parent.
                    Dim newCPMember As New CPMember(newMember.Parent, newMember, True, True)
                    newCPMember.CPMemberOption = CPMember.CPOption.FunctionOnMember
                    Dim UniqueName As String = newCPMember.Caption
                    newCPMember.CPInnerFunction = NewInnerSetFunction

                    'check if member is already in the list
                    Dim ItemAlreadyExists As Boolean = False
                    ' Cleared before it is reused as the loop variable. If the scan finds no
                    ' match, ItemAlreadyExists stays False and the uncheck below is skipped.
                    newMemberListItem = Nothing
                    ListViewControl.BeginUpdate()

                    For Each newMemberListItem In ListViewControl.Items
                        If Not newMemberListItem.Tag Is Nothing Then
                            ' Only entries whose Tag is exactly a CPMember take part, compared by
                            ' ObjectID with the menu's CPMember.
                            If newMemberListItem.Tag.GetType Is GetType(CPMember) Then
                                If DirectCast(newMemberListItem.Tag, CPMember).ObjectID.Equals(DirectCast(menu.OwnerItem.Tag, CPMember).ObjectID) Then
                                    ItemAlreadyExists = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If ItemAlreadyExists = True Then
                        If newMemberListItem Is Nothing Then
                        Else
                            'Removing the level from the selection
                            'Now we remove it from the query
                            BlocCheckedChange = True
                            newMemberListItem.Checked = False
                            DirectCast(menu.OwnerItem.Tag, CPMember).IsIncluded = False
                            BlocCheckedChange = False
                        End If
                    End If
                    'Changing the icon for the inner set
                    newMemberListItem = Me.AddListItem(newCPMember.Caption, newCPMember, 60)

                    Dim NewItemCaption As String = newCPMember.Caption

                    RaiseEvent PropertyChanged(Me, PropertyEnum.MemberAdded, Nothing)


                Catch ex As Exception
                    newMemberListItem = Nothing
                    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If

            ' Index is -1 for an item that is not in a ListView's collection, so a returned item
            ' that was not inserted falls back to the default selection. The same fallback applies
            ' to Nothing from an error branch or from a Tag type that no branch handles.
            If Not newMemberListItem Is Nothing Then
                If newMemberListItem.Index > -1 Then
                    ListViewControl_Selection(newMemberListItem.Index)
                Else
                    Me.ListViewSelectItem()
                End If
            Else
                Me.ListViewSelectItem()
            End If
            ' Closes the BeginUpdate opened in the branch, after the selection has been made.
            ListViewControl.EndUpdate()


    End Sub


#End Region

End Class


End Namespace
