' Context-menu handlers that add derived member entries to the query designer's list: an entry for
' a member's last child, for its children, or for its descendants at a chosen level. Each handler
' reads a Member or CPMember from the clicked menu item's Tag, or from its owner item's Tag for
' levels, and wraps it in a new CPMember whose CPMemberOption records the derivation. It then
' unchecks any list entry for the same ObjectID and appends the new entry through AddListItem,
' using a measure or member icon. Finally it raises PropertyChanged with
' BlocCheckedChangeProperty. The ListViewControl edits happen inside BeginUpdate/EndUpdate, and
' unchecks happen while BlocCheckedChange is held True.
Imports System.Windows.Forms
Imports GarroTix.UI.GUI.Orion.Core
Imports System.Drawing
Imports C1.Win.C1FlexGrid
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdGlobals
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class QueryDesignerDataSource
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region "LastChild/First/Sibling"

        ''' <summary>
        ''' Adds a last-child entry for the member on the clicked menu item, unchecks any existing
        ''' entry for the same object and marks it not included, then selects the new row.
        ''' </summary>
        Private Sub LasttChildMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)

            ' Serves as the loop variable of the duplicate scan and then holds the newly added
            ' row, which is what gets selected at the end.
            Dim i As ListViewItem
            Dim bool_unique As Boolean = False

            If sender Is Nothing Then
            Else
                ' The type test is exact, so a sender whose type derives from ToolStripMenuItem is
                ' ignored rather than handled.
                If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
                Dim mi As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

                If mi Is Nothing Then Exit Sub
                If mi.Tag Is Nothing Then Exit Sub

                ' Exact type comparison: a Tag whose runtime type is CPMember takes the False
                ' branch even if CPMember were related to Member by inheritance.
                Select Case mi.Tag.GetType Is GetType(Member)
                    Case True
                        Try
                            Dim orgMember As Member = CType(mi.Tag, Member)
                            ' Two separate wrappers of the same Member are built: cpm becomes the
                            ' list entry and mcpSource becomes its base element.
                            Dim cpm As New CPMember(orgMember, True, True)

                            Dim orgCPmember As Member = CType(mi.Tag, Member)
                            Dim mcpSource As New CPMember(orgCPmember, True, True)

                            ' For a tagged member X, the new entry is cpm(X) with option
                            ' CPOption_LastChild, and its MCPBaseElement is a second wrapper of X
                            ' with option LastChildChecked.
                            mcpSource.CPMemberOption = CPMember.CPOption.LastChildChecked
                            cpm.CPMemberOption = CPMember.CPOption.CPOption_LastChild
                            cpm.MCPBaseElement = mcpSource

                            'Unselects the item if it already exists--> repositionning
                            ListViewControl.BeginUpdate()
                            ' Only rows whose Tag is exactly a Member are compared here, so
                            ' composed CPMember rows for the same object are never matched in this
                            ' branch.
                            For Each i In ListViewControl.Items
                                If Not Nothing Is i.Tag AndAlso
                                i.Tag.GetType Is GetType(Member) Then

                                    If CType(i.Tag, Member).ObjectID.Equals(CType(mi.Tag, Member).ObjectID) Then
                                        bool_unique = True
                                        Exit For
                                    End If
                                End If
                            Next

                            ' Both tests are needed because when the loop ends without a match, i
                            ' still refers to the last row visited, or is Nothing on an empty
                            ' list, so i alone cannot show that a match was found.
                            If bool_unique AndAlso Not i Is Nothing Then
                                ' BlocCheckedChange is True only while the matched row's Checked
                                ' state changes and is reset straight after.
                                BlocCheckedChange = True
                                i.Checked = False
                                ' Marks the tagged Member itself as excluded, not the new wrapper.
                                CType(mi.Tag, Member).IsIncluded = False
                                BlocCheckedChange = False
                            End If

                            ' The icon depends on the dimension type of the wrapper's hierarchy:
                            ' Measure dimensions get the measure icon, and every other type gets
                            ' the member icon.
                            If cpm.Heirarchy.DimensionType = DimensionTypeEnum.Measure Then
                                i = AddListItem(cpm.Caption, cpm, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Measure)
                            Else
                                i = AddListItem(cpm.Caption, cpm, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Member)
                            End If

                            ' This is raised only after AddListItem returns. A failure anywhere in
                            ' the Try is shown in a message box, nothing is raised and the list is left as
                            ' far as it got.
                            RaiseEvent PropertyChanged(Me, PropertyEnum.BlocCheckedChangeProperty, Nothing)

                        Catch ex As Exception
                            ' Clearing i prevents the selection step after the Select Case from
                            ' picking a row when the add failed.
                            i = Nothing
                            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                    Case False
                        ' This branch handles a Tag that is already a composed CPMember, so the
                        ' new entry is layered on top of it. Any other Tag type does nothing.
                        If mi.Tag.GetType Is GetType(CPMember) Then
                            Try
                                Dim cpm As CPMember = CType(mi.Tag, CPMember)
                                Dim orgCPmember As Member = cpm.Parent
                                ' The new wrapper is built from the entry's Parent together with
                                ' the entry itself, and the entry becomes its base element, which
                                ' chains derivations.
                                Dim mcpSource As New CPMember(orgCPmember, cpm, True, True)
                                mcpSource.CPMemberOption = CPMember.CPOption.CPOption_LastChild
                                mcpSource.MCPBaseElement = cpm

                                'Unselects the item if it already exists--> repositionning
                                ListViewControl.BeginUpdate()
                                For Each i In ListViewControl.Items
                                    If Not Nothing Is i.Tag AndAlso
                                    i.Tag.GetType Is GetType(CPMember) Then
                                        ' Matching uses the ObjectID of the tagged CPMember, so
                                        ' the row being replaced is the one that holds that
                                        ' composed entry.
                                        If CType(i.Tag, CPMember).ObjectID.Equals(cpm.ObjectID) Then
                                            bool_unique = True
                                            Exit For
                                        End If
                                    End If
                                Next

                                If bool_unique AndAlso Not i Is Nothing Then
                                    BlocCheckedChange = True
                                    i.Checked = False
                                    ' The exclusion is set on the tagged CPMember, the same object
                                    ' whose ObjectID was matched.
                                    CType(mi.Tag, CPMember).IsIncluded = False
                                    BlocCheckedChange = False

                                End If

                                If mcpSource.Heirarchy.DimensionType = DimensionTypeEnum.Measure Then
                                    i = AddListItem(mcpSource.Caption, mcpSource, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Measure)
                                Else
                                    i = AddListItem(mcpSource.Caption, mcpSource, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Member)
                                End If

                                RaiseEvent PropertyChanged(Me, PropertyEnum.BlocCheckedChangeProperty, Nothing)

                            Catch ex As Exception
                                i = Nothing
                                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try

                        End If
                End Select
                ' The new row is selected by its index only when AddListItem returned a row. After
                ' a caught failure, i is Nothing.
                If Not Nothing Is i Then ListViewControl_Selection(i.Index)
                ' Ends the batched list update begun inside whichever branch ran.
                ListViewControl.EndUpdate()
            End If
        End Sub

        Private Sub FirstSiblingMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)

        End Sub

        Private Sub LastSiblingMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)

        End Sub

        Private Sub TupleError(ByVal tip As String)

            Dim s As String = ""

        End Sub

        Private Sub TupleMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim tupleString As New GarroTix.Strings.CPStrings
        End Sub

        ''' <summary>
        ''' Handles the children menu command with the same steps as the last-child handler. The
        ''' entry uses CPOption_Children and its source uses LeafChecked. Unlike the last-child handler,
        ''' it leaves IsIncluded unchanged and does not select the new item.
        ''' </summary>
        Private Sub ChildrenMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)

            ' Holds the matched row during the scan and then the added row. It is never used for
            ' selection here.
            Dim i As ListViewItem
            Dim bool_unique As Boolean

            If sender Is Nothing Then
            Else
                If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
                Dim mi As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

                If mi Is Nothing Then Exit Sub
                If mi.Tag Is Nothing Then Exit Sub

                ' The branching matches the last-child handler: an exact Member tag versus a
                ' CPMember tag.
                Select Case mi.Tag.GetType Is GetType(Member)
                    Case True
                        Try
                            Dim cpm As New CPMember(CType(mi.Tag, Member), True, True)
                            Dim mcpSource As New CPMember(CType(mi.Tag, Member), True, True)
                            ' For a tagged member X, the entry is a wrapper of X with
                            ' CPOption_Children whose base element is a second wrapper of X marked
                            ' LeafChecked.
                            mcpSource.CPMemberOption = CPMember.CPOption.LeafChecked
                            cpm.CPMemberOption = CPMember.CPOption.CPOption_Children
                            cpm.MCPBaseElement = mcpSource

                            'Unselects the item if it already exists--> repositionning
                            ListViewControl.BeginUpdate()
                            For Each i In ListViewControl.Items
                                If Not Nothing Is i.Tag AndAlso
                                i.Tag.GetType Is GetType(Member) Then

                                    ' The comparison is against the ObjectID of the tagged Member,
                                    ' limited to rows whose Tag is exactly a Member.
                                    If CType(i.Tag, Member).ObjectID.Equals(CType(mi.Tag, Member).ObjectID) Then
                                        bool_unique = True
                                        Exit For
                                    End If
                                End If
                            Next

                            ' As in the last-child handler, a stale i from a scan with no match is
                            ' ruled out by requiring bool_unique.
                            If bool_unique AndAlso Not i Is Nothing Then
                                BlocCheckedChange = True
                                i.Checked = False
                                BlocCheckedChange = False

                            End If

                            If cpm.Heirarchy.DimensionType = DimensionTypeEnum.Measure Then
                                i = AddListItem(cpm.Caption, cpm, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Measure)
                            Else
                                i = AddListItem(cpm.Caption, cpm, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Member)
                            End If

                            RaiseEvent PropertyChanged(Me, PropertyEnum.BlocCheckedChangeProperty, Nothing)

                        Catch ex As Exception
                            ' i is not cleared on failure, because this handler never selects a
                            ' row afterwards.
                            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                    Case False
                        If mi.Tag.GetType Is GetType(CPMember) Then
                            Try
                                Dim cpm As CPMember = CType(mi.Tag, CPMember)
                                ' The wrapper is built from the tagged entry's Parent and the
                                ' entry itself, so the children entry derives from the existing
                                ' composed entry.
                                Dim mcpSource As New CPMember(cpm.Parent, cpm, True, True)
                                ' In this branch only the new wrapper carries an option. The
                                ' tagged entry becomes its base element unchanged, with no
                                ' LeafChecked wrapper.
                                mcpSource.CPMemberOption = CPMember.CPOption.CPOption_Children
                                mcpSource.MCPBaseElement = cpm

                                'Unselects the item if it already exists--> repositionning
                                ListViewControl.BeginUpdate()
                                For Each i In ListViewControl.Items
                                    If Not Nothing Is i.Tag AndAlso
                                    i.Tag.GetType Is GetType(CPMember) Then

                                        ' Rows are matched by the ObjectID of the tagged CPMember.
                                        If CType(i.Tag, CPMember).ObjectID.Equals(cpm.ObjectID) Then
                                            bool_unique = True
                                            Exit For
                                        End If
                                    End If
                                Next

                                If bool_unique AndAlso Not i Is Nothing Then
                                    BlocCheckedChange = True
                                    i.Checked = False
                                    BlocCheckedChange = False

                                End If

                                If mcpSource.Heirarchy.DimensionType = DimensionTypeEnum.Measure Then
                                    i = AddListItem(mcpSource.Caption, mcpSource, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Measure)
                                Else
                                    i = AddListItem(mcpSource.Caption, mcpSource, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Member)
                                End If

                                RaiseEvent PropertyChanged(Me, PropertyEnum.BlocCheckedChangeProperty, Nothing)

                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try

                        End If
                End Select
                ' Closes the batch update opened in the branch that ran.
                ListViewControl.EndUpdate()
            End If

        End Sub

#End Region

#Region "Drill Level"

        ''' <summary>
        ''' Adds a descendants entry when a level item is clicked in a submenu: the level comes from
        ''' the clicked item's Tag and the member from its owner item's Tag.
        ''' </summary>
        Private Sub DrillDownMemberDescendantLevel(ByVal sender As Object, ByVal e As System.EventArgs)


            Dim i As ListViewItem
            Dim bool_unique As Boolean

            ' Set from the clicked item's Tag once the owner's Tag type is known, and stored on
            ' the new entry as its DescendantLevel.
            Dim dslevel As Level
            Dim dsmenu As ToolStripMenuItem

            If sender Is Nothing Then
            Else
                If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
                dsmenu = CType(sender, ToolStripMenuItem)

                If dsmenu Is Nothing Then Exit Sub
                If dsmenu.Tag Is Nothing Then Exit Sub
                ' The clicked item must carry exactly a Level, and every exit before BeginUpdate
                ' leaves the list untouched.
                If Not dsmenu.Tag.GetType Is GetType(Level) Then Exit Sub

                ' The member is read from OwnerItem, so the level item must sit in a submenu under
                ' an item tagged with a Member or CPMember.
                If dsmenu.OwnerItem Is Nothing Then Exit Sub
                If dsmenu.OwnerItem.Tag Is Nothing Then Exit Sub

                ' Exact type comparison on the owner's Tag chooses between a plain Member and a
                ' composed CPMember.
                Select Case dsmenu.OwnerItem.Tag.GetType Is GetType(Member)
                    Case True
                        dslevel = CType(dsmenu.Tag, Level)
                        Dim dsmember As Member = CType(dsmenu.OwnerItem.Tag, Member)

                        If dslevel Is Nothing Then Exit Sub
                        If dsmember Is Nothing Then Exit Sub

                        Try

                            ' Only one wrapper is created, with option DescendantChecked and the
                            ' chosen level, and no MCPBaseElement is assigned.
                            Dim cpm As New CPMember(dsmember, True, True)
                            cpm.CPMemberOption = CPMember.CPOption.DescendantChecked
                            cpm.DescendantLevel = dslevel

                            'Unselects the item if it already exists--> repositionning
                            ListViewControl.BeginUpdate()
                            For Each i In ListViewControl.Items
                                If Not Nothing Is i.Tag AndAlso
                                i.Tag.GetType Is GetType(Member) Then

                                    ' Duplicates are found by the owner member's ObjectID among
                                    ' rows whose Tag is exactly a Member.
                                    If CType(i.Tag, Member).ObjectID.Equals(CType(dsmenu.OwnerItem.Tag, Member).ObjectID) Then
                                        bool_unique = True
                                        Exit For
                                    End If
                                End If
                            Next

                            ' Requires bool_unique because i may still hold the last row visited
                            ' when nothing matched.
                            If bool_unique AndAlso Not i Is Nothing Then
                                BlocCheckedChange = True
                                i.Checked = False
                                BlocCheckedChange = False

                            End If

                            ' The icon is chosen from the new wrapper's hierarchy dimension type,
                            ' measure versus everything else.
                            If cpm.Heirarchy.DimensionType = DimensionTypeEnum.Measure Then
                                i = AddListItem(cpm.Caption, cpm, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Measure)
                            Else
                                i = AddListItem(cpm.Caption, cpm, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Member)
                            End If

                            RaiseEvent PropertyChanged(Me, PropertyEnum.BlocCheckedChangeProperty, Nothing)

                        Catch ex As Exception
                            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                    Case False
                        ' Owner tags of any type other than Member or CPMember leave the handler
                        ' without adding anything.
                        If dsmenu.OwnerItem.Tag.GetType Is GetType(CPMember) Then
                            dslevel = CType(dsmenu.Tag, Level)
                            Dim dscpmember As CPMember = CType(dsmenu.OwnerItem.Tag, CPMember)

                            If dslevel Is Nothing Then Exit Sub
                            If dscpmember Is Nothing Then Exit Sub

                            Try
                                ' The wrapper is built from the composed entry's Parent together
                                ' with the entry, and receives the descendant option and level
                                ' directly.
                                Dim cpm As New CPMember(dscpmember.Parent, dscpmember, True, True)
                                cpm.CPMemberOption = CPMember.CPOption.DescendantChecked
                                cpm.DescendantLevel = dslevel

                                'Unselects the item if it already exists--> repositionning
                                ListViewControl.BeginUpdate()
                                For Each i In ListViewControl.Items
                                    If Not Nothing Is i.Tag AndAlso
                                    i.Tag.GetType Is GetType(CPMember) Then

                                        ' Rows are matched by the owner CPMember's ObjectID,
                                        ' limited to rows tagged exactly as CPMember.
                                        If CType(i.Tag, CPMember).ObjectID.Equals(dscpmember.ObjectID) Then
                                            bool_unique = True
                                            Exit For
                                        End If
                                    End If
                                Next

                                If bool_unique AndAlso Not i Is Nothing Then
                                    BlocCheckedChange = True
                                    i.Checked = False
                                    BlocCheckedChange = False
                                End If

                                If cpm.Heirarchy.DimensionType = DimensionTypeEnum.Measure Then
                                    i = AddListItem(cpm.Caption, cpm, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Measure)
                                Else
                                    i = AddListItem(cpm.Caption, cpm, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Member)
                                End If

                                ' Raised after the new row is added. A failure before this point
                                ' skips it and shows the message instead.
                                RaiseEvent PropertyChanged(Me, PropertyEnum.BlocCheckedChangeProperty, Nothing)

                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try

                        End If
                End Select
                ' Ends the batch update for either branch. The new row is not selected by this
                ' handler.
                ListViewControl.EndUpdate()
            End If


        End Sub

#End Region

    End Class
End Namespace
