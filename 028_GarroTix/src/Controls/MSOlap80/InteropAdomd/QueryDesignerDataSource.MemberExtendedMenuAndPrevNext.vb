' Builds the extended submenu for a cube member and handles its previous-member and next-member
' commands. Each menu entry carries its target in Tag: a Member for navigation commands, or a
' Level for the descendant-level entries. A click handler reads that Tag and wraps the member in a
' CPMember with a navigation option. It then unchecks any list entry already holding the same
' object and adds the derived entry to ListViewControl before raising PropertyChanged. The
' handlers share ListViewControl, BlocCheckedChange and ImageList16Olap with the rest of the
' class, and they only work on menus built here, since they depend on the Tag values set below.
Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.Controls.WinForms.Declarations
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.WinForms.Controls
Imports GarroTix.Common.Definitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DesignerQuery.Declaration

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class QueryDesignerDataSource
        Inherits BaseToolBarListView


#Region "Menu Extended properties"
        ''' <summary>
        ''' Rebuilds MyMenu's drop-down for MyMember. Members on a level with a positive Cardinality
        ''' get previous/next entries, plus a parallel entry for time hierarchies. Members with
        ''' children and a deeper level get first/last child, ascendants, children and one entry per
        ''' lower level. Any other member gets only ascendants. Errors are swallowed, so a failing
        ''' member lookup simply leaves fewer entries.
        ''' </summary>
        Private Sub PrepareExtendedPropertiesMenu(ByRef MyMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member, ByRef MyMenu As System.Windows.Forms.ToolStripMenuItem)

            Try

                ' Clearing first keeps repeated openings of the context menu from piling up
                ' entries from earlier members.
                MyMenu.DropDownItems.Clear()

                If MyMember.Level.Cardinality > 0 Then

                    Dim NewMenu As ToolStripMenuItem

                    NewMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_PrevMember, ImageList16Olap.Images(33), AddressOf PrevMemberMenuClicked)
                    NewMenu.Tag = MyMember
                    MyMenu.DropDownItems.Add(NewMenu)
                    NewMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_NextMember, ImageList16Olap.Images(33), AddressOf NextMemberMenuClicked)
                    NewMenu.Tag = MyMember
                    MyMenu.DropDownItems.Add(NewMenu)
                    MyMenu.DropDownItems.Add(New ToolStripSeparator)

                    ' The parallel-period entry is offered only on time hierarchies, and it gets
                    ' its own separator so it stands apart from previous/next.
                    If MyMember.Heirarchy.IsTimeHierarchy Then

                        NewMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_ParallelMember, ImageList16Olap.Images(49), AddressOf ParallelMenuClicked)
                        NewMenu.Tag = MyMember
                        MyMenu.DropDownItems.Add(NewMenu)
                        MyMenu.DropDownItems.Add(New ToolStripSeparator)

                    End If

                    ' The from-start/to-end entries are skipped for SQL Server Analysis Services
                    ' and added by FromStart_Or_ToEnd_Menu for every other server type.
                    If Not Server.ServerType = OlapServerType.SQLServerAnalysisServer Then
                        FromStart_Or_ToEnd_Menu(MyMember, MyMenu)
                    End If

                End If

                ' Exit Try jumps to the visibility check after the block, so any entries already
                ' added are still shown.
                If MyMember.Level Is Nothing Then
                    Exit Try
                End If

                ' Or evaluates both operands, so NextLevel is read even when ChildCount is zero;
                ' that is harmless here because Level was just checked. Leaf members and members
                ' on the deepest level only get Ascendants.
                If MyMember.ChildCount <= 0 Or MyMember.Level.NextLevel Is Nothing Then

                    Dim NewMenu As ToolStripMenuItem
                    NewMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_Ascendants, ImageList16Olap.Images(33), AddressOf AscendansMenuClicked)
                    NewMenu.Tag = MyMember
                    MyMenu.DropDownItems.Add(NewMenu)

                Else

                    Dim NewMenu As ToolStripMenuItem
                    NewMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_FirstChild, ImageList16Olap.Images(33), AddressOf FirstChildMenuClicked)
                    NewMenu.Tag = MyMember

                    MyMenu.DropDownItems.Add(NewMenu)

                    NewMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_LastChild, ImageList16Olap.Images(33), AddressOf LasttChildMenuClicked)
                    NewMenu.Tag = MyMember
                    MyMenu.DropDownItems.Add(NewMenu)

                    NewMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_Ascendants, ImageList16Olap.Images(33), AddressOf AscendansMenuClicked)
                    NewMenu.Tag = MyMember
                    MyMenu.DropDownItems.Add(NewMenu)

                    MyMenu.DropDownItems.Add(New ToolStripSeparator)

                    ' InternalLevel starts one level below the member and walks down the NextLevel
                    ' chain. For example, a Year member in Year > Month > Day gets entries Month
                    ' and Day after the Children entry.
                    Dim InternalLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                    InternalLevel = MyMember.Level.NextLevel

                    NewMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_Children + " - CHILDREN", ImageList16Olap.Images(33), AddressOf ChildrenMenuClicked)
                    NewMenu.Tag = MyMember
                    MyMenu.DropDownItems.Add(NewMenu)
                    MyMenu.DropDownItems.Add(New ToolStripSeparator)

                    Do While Not InternalLevel Is Nothing

                        ' Each level entry is tagged with the Level itself, not the member, and
                        ' its icon index comes from the level depth through IconHelper.
                        NewMenu = New ToolStripMenuItem(InternalLevel.Caption, ImageList16Olap.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.IconHelper.GetLevelIconIndex(InternalLevel.Depth)), AddressOf DrillDownMemberDescendantLevel)
                        NewMenu.Tag = InternalLevel
                        MyMenu.DropDownItems.Add(NewMenu)

                        ' This if/else is the same as assigning NextLevel directly; the loop ends
                        ' once the deepest level has been added.
                        If Not InternalLevel.NextLevel Is Nothing Then
                            InternalLevel = InternalLevel.NextLevel
                        Else
                            InternalLevel = Nothing
                        End If

                    Loop
                End If
            Catch ex As Exception

            End Try

            ' The menu, its Tag and MenuMemberFunction_Sep are turned on only when at least one
            ' entry was built. With no entries, their earlier visibility and enabled state are
            ' left unchanged.
            If MyMenu.DropDownItems.Count > 0 Then

                MyMenu.Enabled = True
                MyMenu.Visible = True
                MyMenu.Tag = MyMember
                MenuMemberFunction_Sep.Visible = True

            End If
        End Sub


        ''' <summary>
        ''' Appends the Children entry, a separator and one entry per lower level to MyMenu without
        ''' clearing it first. It adds nothing when the member has no level, no children or no
        ''' deeper level. Unlike PrepareExtendedPropertiesMenu, it never changes the menu's Enabled
        ''' or Visible state.
        ''' </summary>
        Private Sub PrepareInternalDescendantLevels(ByRef MyMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member, ByRef MyMenu As System.Windows.Forms.ToolStripMenuItem)
            Try
                If MyMember.Level Is Nothing Then
                    Return
                End If
                If MyMember.ChildCount <= 0 Then
                    Return
                End If
                If MyMember.Level.NextLevel Is Nothing Then
                    Return
                End If
                Dim InternalLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                InternalLevel = MyMember.Level.NextLevel
                Dim NewMenu As ToolStripMenuItem
                NewMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_Children + " - CHILDREN", ImageList16Olap.Images(33), AddressOf ChildrenMenuClicked)
                NewMenu.Tag = MyMember
                MyMenu.DropDownItems.Add(NewMenu)
                MyMenu.DropDownItems.Add(New ToolStripSeparator)
                Do While Not InternalLevel Is Nothing
                    NewMenu = New ToolStripMenuItem(InternalLevel.Caption, ImageList16Olap.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.IconHelper.GetLevelIconIndex(InternalLevel.Depth)), AddressOf DrillDownMemberDescendantLevel)
                    NewMenu.Tag = InternalLevel
                    MyMenu.DropDownItems.Add(NewMenu)
                    If Not InternalLevel.NextLevel Is Nothing Then
                        InternalLevel = InternalLevel.NextLevel
                    Else
                        InternalLevel = Nothing
                    End If
                Loop
            Catch ex As Exception
            End Try
        End Sub

#End Region

#Region "Menu Drill - Replace member by child member"
        ''' <summary>
        ''' Handles the previous-member command. The Tag chooses the branch: a plain Member is
        ''' wrapped twice, while an existing CPMember is chained under a new CPMember built from its
        ''' Parent. In both cases the original list entry is unchecked and the new derived entry is
        ''' appended and selected.
        ''' </summary>
        Private Sub PrevMemberMenuClicked(ByVal sender As Object, ByVal e As EventArgs)
            Dim ItemRemoved As ListViewItem = Nothing
            Dim IsExistInQuery As Boolean
            If sender Is Nothing Then Return
            ' GetType Is compares exact types, so a class derived from ToolStripMenuItem is
            ' rejected here.
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Return
            Dim fCMenu As ToolStripMenuItem

            fCMenu = CType(sender, ToolStripMenuItem)

            If fCMenu Is Nothing Then Return
            If fCMenu.Tag Is Nothing Then Return

            ' Select Case True runs the first Case whose test is True. A Tag that is neither
            ' exactly a Member nor exactly a CPMember falls through both branches, and only
            ' EndUpdate runs.
            Select Case True

                Case fCMenu.Tag.GetType() Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)

                    Try

                        ' Two wraps of the same member: CMember is marked Excluded and becomes the
                        ' base element of the derived entry, which gets the previous-member
                        ' option.
                        Dim CPParallelPeriod As New CPMember(CType(fCMenu.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member), True, True)
                        Dim CMember As New CPMember(CType(fCMenu.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member), True, True)

                        CMember.CPMemberOption = CPMember.CPOption.Excluded
                        CPParallelPeriod.CPMemberOption = CPMember.CPOption.CPOption_PrevMember

                        IsExistInQuery = False
                        ItemRemoved = Nothing

                        ListViewControl.BeginUpdate()

                        ' Looks for a list entry holding the same server member, matched by
                        ' ObjectID rather than by reference, so a different Member instance for
                        ' the same object still counts.
                        For Each ItemRemoved In ListViewControl.Items
                            If Not ItemRemoved.Tag Is Nothing AndAlso _
                                    ItemRemoved.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                                If (CType(ItemRemoved.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).ObjectID.Equals(CType(fCMenu.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).ObjectID)) Then
                                    IsExistInQuery = True
                                    Exit For
                                End If
                            End If
                        Next

                        ' Both tests are needed: the flag marks a real match, and ItemRemoved is
                        ' only assigned when the list had items to iterate.
                        If IsExistInQuery AndAlso Not ItemRemoved Is Nothing Then
                            ' BlocCheckedChange is raised only while the entry is unchecked and
                            ' the member's IsIncluded is cleared, then lowered again.
                            BlocCheckedChange = True
                            ItemRemoved.Checked = False
                            CType(fCMenu.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).IsIncluded = False
                            BlocCheckedChange = False
                        End If
                        ' The Excluded wrapper becomes the base element, so the derived entry
                        ' refers to the member without the member itself being included.
                        CPParallelPeriod.MCPBaseElement = CMember

                        'On doit ajouter le ParallelPeriodMember
                        If CPParallelPeriod.Heirarchy.DimensionType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                            ' Icon 53 marks derived entries from a time dimension and 34 marks all
                            ' others; ItemRemoved now points at the newly added item so it can be
                            ' selected below.
                            ItemRemoved = AddListItem( _
                                CPParallelPeriod.Caption, _
                                CPParallelPeriod, _
                                53)
                        Else
                            ItemRemoved = AddListItem( _
                                CPParallelPeriod.Caption, _
                                CPParallelPeriod, _
                                34)
                        End If

                        RaiseEvent PropertyChanged(Me, PropertyEnum.NewCPParralleMember, Nothing)


                    Catch ex As Exception
                    End Try

                ' Here the Tag is an existing derived entry, so the new CPMember is built from its
                ' Parent and the tagged CPMember. Unlike the Member branch, the tagged CPMember is
                ' not switched to Excluded.
                Case fCMenu.Tag.GetType() Is GetType(CPMember)

                    Try

                        Dim CMPMember As CPMember = CType(fCMenu.Tag, CPMember)
                        Dim Member As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = CMPMember.Parent


                        Dim CPParallelPeriod As CPMember = New CPMember(Member, CMPMember, True, True)
                        CPParallelPeriod.CPMemberOption = CPMember.CPOption.CPOption_PrevMember

                        ListViewControl.BeginUpdate()

                        IsExistInQuery = False
                        ItemRemoved = Nothing

                        For Each ItemRemoved In ListViewControl.Items
                            If Not ItemRemoved.Tag Is Nothing AndAlso _
                                ItemRemoved.Tag.GetType Is GetType(CPMember) Then
                                ' Matches list entries holding a CPMember with the same ObjectID
                                ' as the tagged one, so the earlier derived entry is unchecked.
                                If (CType(ItemRemoved.Tag, CPMember).ObjectID.Equals(CMPMember.ObjectID)) Then
                                    IsExistInQuery = True
                                    Exit For
                                End If
                            End If
                        Next

                        If IsExistInQuery AndAlso Not ItemRemoved Is Nothing Then
                            BlocCheckedChange = True
                            ItemRemoved.Checked = False
                            CType(fCMenu.Tag, CPMember).IsIncluded = False
                            BlocCheckedChange = False
                        End If

                        ' Chaining the tagged CPMember as the base element lets previous-member
                        ' steps stack on an entry that is already derived.
                        CPParallelPeriod.MCPBaseElement = CMPMember
                        If CPParallelPeriod.Heirarchy.DimensionType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                            ItemRemoved = AddListItem( _
                                CPParallelPeriod.Caption, _
                                CPParallelPeriod, _
                                53)
                        Else
                            ItemRemoved = AddListItem( _
                                CPParallelPeriod.Caption, _
                                CPParallelPeriod, _
                                34)
                        End If

                        RaiseEvent PropertyChanged(Me, PropertyEnum.NewCPParralleMember, Nothing)

                    Catch ex As Exception

                    End Try

            End Select

            ' After any branch, ItemRemoved is the added item, or a found item if adding failed,
            ' or Nothing. Only a non-Nothing item is selected.
            If Not ItemRemoved Is Nothing Then
                ListViewControl_Selection(ItemRemoved.Index)
            End If

            ' Exceptions in both branches are swallowed inside their Try blocks, so this EndUpdate
            ' still runs to pair with BeginUpdate.
            ListViewControl.EndUpdate()

        End Sub

        ''' <summary>
        ''' Mirrors PrevMemberMenuClicked but sets the Next_Member option. In the Member branch the
        ''' base element is linked before the list is scanned, which does not affect the result
        ''' because the scan only reads ObjectIDs.
        ''' </summary>
        Private Sub NextMemberMenuClicked(ByVal sender As Object, ByVal e As EventArgs)
            Dim ItemRemoved As ListViewItem = Nothing
            Dim IsExistInQuery As Boolean = False
            If sender Is Nothing Then Return
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Return
            Dim fCMenu As ToolStripMenuItem
            fCMenu = CType(sender, ToolStripMenuItem)
            If fCMenu Is Nothing Then Return
            If fCMenu.Tag Is Nothing Then Return
            Select Case True
                Case fCMenu.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                    Try
                        Dim CPParallelPeriod As New CPMember(CType(fCMenu.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member), True, True)
                        Dim CMember As New CPMember(CType(fCMenu.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member), True, True)
                        CMember.CPMemberOption = CPMember.CPOption.Excluded
                        CPParallelPeriod.CPMemberOption = CPMember.CPOption.Next_Member
                        ' The Excluded copy of the clicked member is the base of the Next_Member
                        ' entry, the same pairing used for the previous-member command.
                        CPParallelPeriod.MCPBaseElement = CMember
                        ListViewControl.BeginUpdate()
                        ' IsExistInQuery starts False from its declaration, so only a matching
                        ' ObjectID below can set it.
                        For Each ItemRemoved In ListViewControl.Items
                            If Not ItemRemoved.Tag Is Nothing AndAlso _
                                    ItemRemoved.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                                If (CType(ItemRemoved.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).ObjectID.Equals(CType(fCMenu.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).ObjectID)) Then
                                    IsExistInQuery = True
                                    Exit For
                                End If
                            End If
                        Next
                        If IsExistInQuery AndAlso Not ItemRemoved Is Nothing Then
                            BlocCheckedChange = True
                            ItemRemoved.Checked = False
                            CType(fCMenu.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).IsIncluded = False
                            BlocCheckedChange = False
                        End If
                        If CPParallelPeriod.Heirarchy.DimensionType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                            ItemRemoved = AddListItem( _
                                CPParallelPeriod.Caption, _
                                CPParallelPeriod, _
                                53)
                        Else
                            ItemRemoved = AddListItem( _
                                CPParallelPeriod.Caption, _
                                CPParallelPeriod, _
                                34)
                        End If
                        RaiseEvent PropertyChanged(Me, PropertyEnum.NewCPParralleMember, Nothing)
                    Catch ex As Exception
                    End Try
                ' Derived-entry branch: the new Next_Member CPMember is built from the tagged
                ' CPMember's Parent and chained to that CPMember as its base element.
                Case fCMenu.Tag.GetType Is GetType(CPMember)
                    Try
                        Dim CPM As CPMember = CType(fCMenu.Tag, CPMember)
                        Dim Member As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = CPM.Parent
                        Dim CPParallelPeriod As CPMember = New CPMember(Member, CPM, True, True)
                        CPParallelPeriod.CPMemberOption = CPMember.CPOption.Next_Member
                        IsExistInQuery = False
                        ItemRemoved = Nothing
                        For Each ItemRemoved In ListViewControl.Items
                            If Not ItemRemoved.Tag Is Nothing AndAlso _
                                ItemRemoved.Tag.GetType Is GetType(CPMember) Then
                                If (CType(ItemRemoved.Tag, CPMember).ObjectID.Equals(CPM.ObjectID)) Then
                                    IsExistInQuery = True
                                    Exit For
                                End If
                            End If
                        Next
                        If IsExistInQuery AndAlso Not ItemRemoved Is Nothing Then
                            BlocCheckedChange = True
                            ItemRemoved.Checked = False
                            CType(fCMenu.Tag, CPMember).IsIncluded = False
                            BlocCheckedChange = False
                        End If
                        CPParallelPeriod.MCPBaseElement = CPM
                        ' In this branch BeginUpdate is called only after the scan and uncheck,
                        ' just before the new item is added.
                        ListViewControl.BeginUpdate()
                        If CPParallelPeriod.Heirarchy.DimensionType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.TimeDimension Then
                            ItemRemoved = AddListItem( _
                                CPParallelPeriod.Caption, _
                                CPParallelPeriod, _
                                53)
                        Else
                            ItemRemoved = AddListItem( _
                                CPParallelPeriod.Caption, _
                                CPParallelPeriod, _
                                34)
                        End If
                        RaiseEvent PropertyChanged(Me, PropertyEnum.NewCPParralleMember, Nothing)
                    Catch ex As Exception
                    End Try
            End Select
            ' Selects the added item so the list follows the newly created entry, then EndUpdate
            ' ends the batch update.
            If Not ItemRemoved Is Nothing Then
                ListViewControl_Selection(ItemRemoved.Index)
            End If
            ListViewControl.EndUpdate()
        End Sub

#End Region

    End Class

End Namespace
