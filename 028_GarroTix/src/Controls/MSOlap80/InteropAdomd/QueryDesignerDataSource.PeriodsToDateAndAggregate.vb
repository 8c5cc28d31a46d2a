' Handles two menu actions on the query designer's list view: toggling a periods-to-date level on
' the selected item, and toggling the aggregate (parallel-period) default action. Both handlers
' read the shared mvarSelectedItem. They walk ListViewControl.SelectedItems to find the list item
' whose Tag has the same UniqueName, then update or replace that Tag and its image index. They
' finish by raising PropertyChanged with ItemAdded and reselecting the item. A plain CPMember or
' Member is wrapped in a new TimeMember holding one CPPeriodsToDate, while an existing TimeMember
' has the level removed if present or added otherwise. The aggregate handler passes CPMember,
' Level and CPLevel selections on to OnMenuCreateMember, using the isCallFromMenuAggregate flag to
' mark those calls.
#Region "Imports"

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Common.Events
Imports GarroTix.Controls.MSOlap80.Toolbars
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls


#End Region

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region "Events declaration"

#End Region


#Region "Variables declaration"

#End Region

#Region "Toolstrip Members"

    ''' <summary>
    ''' Add or remove periods to date for the selected item
    ''' </summary>
    Private Sub OnPeriodsToDateClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The GetType Is checks require exact types, so a subclass of ToolStripMenuItem or of
        ' Level in the Tag is rejected too; every failed check exits with no change.
        If sender Is Nothing Then Exit Sub
        If sender.GetType Is GetType(ToolStripMenuItem) = False Then Exit Sub

        Dim toolstripMIParallelPeriod As ToolStripMenuItem = sender
        If toolstripMIParallelPeriod Is Nothing Then Exit Sub
        If toolstripMIParallelPeriod.Tag Is Nothing Then Exit Sub
        If toolstripMIParallelPeriod.Tag.GetType Is GetType(Level) = False Then Exit Sub

        ' The Level stored in the clicked menu item's Tag is the period level to add or remove,
        ' and Select Case True runs the first Case whose exact-type test holds.
        Dim lvl As Level = toolstripMIParallelPeriod.Tag
        Select Case True
            Case mvarSelectedItem.GetType Is GetType(CPMember)
                ' A CPMember with no TimeMember_Member cannot be wrapped in a TimeMember, so the
                ' click does nothing.
                If CType(mvarSelectedItem, CPMember).TimeMember_Member Is Nothing Then Exit Sub
                Dim mbr As Member = CType(mvarSelectedItem, CPMember).TimeMember_Member

                Dim cpmbr As CPMember = CType(mvarSelectedItem, CPMember)

                Dim MojFormat As String = ""
                Dim MojPomak As String = ""
                Dim moj As Boolean = False
                Dim childOnKojuLeziMoj As CPMember
                ' The Formatiraj_kao option is checked on the member itself first, then up the
                ' ParentCPMember chain; when both the member and an ancestor carry it, the
                ' ancestor's MojFormat and MojPomak overwrite the member's own.
                If cpmbr.CPMemberOption = CPMember.CPOption.cpFormatiraj_kao Then
                    MojFormat = cpmbr.MojFormat
                    MojPomak = cpmbr.MojPomak
                    childOnKojuLeziMoj = cpmbr
                    moj = True
                End If
                If Not cpmbr.ParentCPMember Is Nothing Then
                    ' traži Moj
                    childOnKojuLeziMoj = cpmbr
                    ' Each pass tests the current node's parent and then climbs one level, so with
                    ' a grandparent holding the option the loop checks the parent, moves up,
                    ' matches the grandparent and exits; it stops at the root when nothing
                    ' matches.
                    While Not childOnKojuLeziMoj.ParentCPMember Is Nothing
                        If childOnKojuLeziMoj.ParentCPMember.CPMemberOption = CPMember.CPOption.cpFormatiraj_kao Then
                            MojFormat = childOnKojuLeziMoj.ParentCPMember.MojFormat
                            MojPomak = childOnKojuLeziMoj.ParentCPMember.MojPomak
                            moj = True
                            Exit While
                        End If
                        childOnKojuLeziMoj = childOnKojuLeziMoj.ParentCPMember
                    End While
                End If

                ' The period is built from the underlying time Member rather than the CPMember
                ' wrapper.
                Dim paralelniPeriodDoDatuma As CPPeriodsToDate = New CPPeriodsToDate(CType(mvarSelectedItem, CPMember).TimeMember_Member, lvl)

                ' lvlItem is declared outside the loops, so afterwards it holds the matched item,
                ' the last item enumerated when nothing matched, or Nothing when the selection was
                ' empty.
                Dim lvlItem As System.Windows.Forms.ListViewItem
                If moj = True Then
                    ' LI onda praviti vremensku varijablu
                    If Me.ListViewControl.SelectedItems.Count > 0 Then
                        ' Only the first selected item whose CPMember UniqueName equals the
                        ' selected member is converted; its new TimeMember keeps the original
                        ' CPMember in MCPBaseElement, which lets the removal path restore it
                        ' later.
                        For Each lvlItem In Me.ListViewControl.SelectedItems
                            If Not lvlItem.Tag Is Nothing AndAlso lvlItem.Tag.GetType Is GetType(CPMember) Then
                                If CType(lvlItem.Tag, CPMember).UniqueName.Equals(CType(mvarSelectedItem, CPMember).UniqueName) Then
                                    Dim newTimeMember As TimeMember
                                    newTimeMember = New TimeMember(CType(mvarSelectedItem, CPMember).TimeMember_Member, Nothing)
                                    newTimeMember.CPPeriodsToDates.Add(paralelniPeriodDoDatuma)
                                    newTimeMember.MCPBaseElement = cpmbr
                                    ' Image 36 is set and then replaced by 52 at once, because the
                                    ' collection has just received an entry and its count is above
                                    ' zero.
                                    lvlItem.ImageIndex = 36
                                    If newTimeMember.CPPeriodsToDates.Count > 0 Then
                                        lvlItem.ImageIndex = 52
                                    End If
                                    lvlItem.Tag = newTimeMember
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Else
                    If Me.ListViewControl.SelectedItems.Count > 0 Then
                        For Each lvlItem In Me.ListViewControl.SelectedItems
                            If Not lvlItem.Tag Is Nothing AndAlso lvlItem.Tag.GetType Is GetType(CPMember) Then
                                If CType(lvlItem.Tag, CPMember).UniqueName.Equals(CType(mvarSelectedItem, CPMember).UniqueName) Then
                                    Dim newTimeMember As TimeMember
                                    newTimeMember = New TimeMember(CType(mvarSelectedItem, CPMember).TimeMember_Member, Nothing)
                                    newTimeMember.CPPeriodsToDates.Add(paralelniPeriodDoDatuma)
                                    newTimeMember.MCPBaseElement = cpmbr
                                    lvlItem.ImageIndex = 36
                                    If newTimeMember.CPPeriodsToDates.Count > 0 Then
                                        lvlItem.ImageIndex = 52
                                    End If
                                    lvlItem.Tag = newTimeMember
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
                ' The event passes mvarSelectedItem, which still refers to the original CPMember,
                ' not the TimeMember now stored in the item's Tag.
                RaiseEvent PropertyChanged(Me, QueryDesignerDataSource.PropertyEnum.ItemAdded, mvarSelectedItem)
                ' Reselection uses the item's index when one was found; with no selected items
                ' lvlItem is Nothing and ListViewSelectItem is used instead.
                If Not lvlItem Is Nothing AndAlso lvlItem.IndentCount > -1 Then
                    ListViewControl_Selection(lvlItem.Index)
                Else
                    ListViewSelectItem()
                End If
            ' A plain Member is wrapped the same way but gets no MCPBaseElement, so removing its
            ' last period later puts TimeMember.Member back into the Tag.
            Case mvarSelectedItem.GetType Is GetType(Member)
                Dim lvlItem As System.Windows.Forms.ListViewItem

                Dim periodsToDate As CPPeriodsToDate = New CPPeriodsToDate(CType(mvarSelectedItem, Member), lvl)

                If Me.ListViewControl.SelectedItems.Count > 0 Then
                    For Each lvlItem In Me.ListViewControl.SelectedItems
                        If Not lvlItem.Tag Is Nothing AndAlso lvlItem.Tag.GetType Is GetType(Member) Then
                            If CType(lvlItem.Tag, Member).UniqueName.Equals(CType(mvarSelectedItem, Member).UniqueName) Then
                                Dim newTimeMember As TimeMember
                                newTimeMember = New TimeMember(CType(mvarSelectedItem, Member), Nothing)
                                newTimeMember.CPPeriodsToDates.Add(periodsToDate)
                                lvlItem.ImageIndex = 36
                                If newTimeMember.CPPeriodsToDates.Count > 0 Then
                                    lvlItem.ImageIndex = 52
                                End If
                                lvlItem.Tag = newTimeMember
                                Exit For
                            End If
                        End If
                    Next
                End If

                RaiseEvent PropertyChanged(Me, QueryDesignerDataSource.PropertyEnum.ItemAdded, mvarSelectedItem)

                If Not lvlItem Is Nothing AndAlso lvlItem.IndentCount > -1 Then
                    ListViewControl_Selection(lvlItem.Index)
                Else
                    ListViewSelectItem()
                End If

            ' An existing TimeMember toggles: if it already has a period for this level, that
            ' period is removed and the method returns; otherwise execution falls through to the
            ' add path below.
            Case mvarSelectedItem.GetType Is GetType(TimeMember)
                Dim lvlItem As System.Windows.Forms.ListViewItem
                Dim selectedTimeMember As TimeMember = mvarSelectedItem

                Dim periodsToDates As CPPeriodsToDates = selectedTimeMember.CPPeriodsToDates
                If periodsToDates Is Nothing = False Then
                    If periodsToDates.Count > 0 Then
                        Try
                            ' The collection is looked up by the level's UniqueName; any exception
                            ' here is swallowed by the empty Catch, so execution continues to the
                            ' add path.
                            If periodsToDates(lvl.UniqueName) Is Nothing = False Then
                                periodsToDates.Remove(periodsToDates(lvl.UniqueName))
                                ' Removing a period also resets a cpParallelPeriod default action
                                ' to cpNone.
                                If selectedTimeMember.DefaultAction = CPParallelPeriod.CPOption.cpParallelPeriod Then
                                    selectedTimeMember.DefaultAction = CPParallelPeriod.CPOption.cpNone
                                End If
                                If Me.ListViewControl.SelectedItems.Count > 0 Then
                                    For Each lvlItem In Me.ListViewControl.SelectedItems
                                        If Not lvlItem.Tag Is Nothing AndAlso lvlItem.Tag.GetType Is GetType(TimeMember) Then
                                            If CType(lvlItem.Tag, TimeMember).UniqueName.Equals(selectedTimeMember.UniqueName) Then
                                                selectedTimeMember.CPPeriodsToDates = periodsToDates
                                                ' The item stays a TimeMember while any
                                                ' periods-to-date or parallel periods remain, using
                                                ' image 36, or 49 when parallel periods exist; e.g.
                                                ' one period-to-date and no parallel periods gives
                                                ' both counts 0 after removal, so the Else branch
                                                ' reverts the item.
                                                If selectedTimeMember.CPPeriodsToDates.Count > 0 OrElse selectedTimeMember.CPParallelPeriods.Count > 0 Then
                                                    lvlItem.ImageIndex = 36
                                                    If selectedTimeMember.CPParallelPeriods.Count > 0 Then
                                                        lvlItem.ImageIndex = 49
                                                    End If
                                                    lvlItem.Tag = selectedTimeMember
                                                    lvlItem.Text = selectedTimeMember.Caption
                                                Else
                                                    ' On revert the Tag goes back to the saved CPMember
                                                    ' if there is one, else to the plain Member, and
                                                    ' image 53 is used.
                                                    If selectedTimeMember.MCPBaseElement Is Nothing = False Then
                                                        Try
                                                            lvlItem.Tag = selectedTimeMember.MCPBaseElement
                                                        Catch ex As Exception
                                                        End Try
                                                    Else
                                                        lvlItem.Tag = selectedTimeMember.Member
                                                    End If
                                                    lvlItem.ImageIndex = 53
                                                    lvlItem.Text = selectedTimeMember.Caption
                                                End If
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If

                                RaiseEvent PropertyChanged(Me, QueryDesignerDataSource.PropertyEnum.ItemAdded, mvarSelectedItem)

                                If Not lvlItem Is Nothing AndAlso lvlItem.IndentCount > -1 Then
                                    ListViewControl_Selection(lvlItem.Index)
                                Else
                                    ListViewSelectItem()
                                End If
                                ' Returning here keeps the add path below from adding back the
                                ' level just removed.
                                Exit Sub
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If

                ' Add path: the new period is appended to the TimeMember's existing collection, so
                ' one TimeMember can hold periods for several levels.
                Dim periodsToDate As CPPeriodsToDate = New CPPeriodsToDate(CType(mvarSelectedItem, TimeMember).Member, lvl)

                If Me.ListViewControl.SelectedItems.Count > 0 Then
                    For Each lvlItem In Me.ListViewControl.SelectedItems
                        If Not lvlItem.Tag Is Nothing AndAlso lvlItem.Tag.GetType Is GetType(TimeMember) Then
                            If CType(lvlItem.Tag, TimeMember).UniqueName.Equals(CType(mvarSelectedItem, TimeMember).UniqueName) Then
                                CType(mvarSelectedItem, TimeMember).CPPeriodsToDates.Add(periodsToDate)
                                lvlItem.ImageIndex = 36
                                If CType(mvarSelectedItem, TimeMember).CPPeriodsToDates.Count > 0 Then
                                    lvlItem.ImageIndex = 52
                                End If
                                ' The Tag is set to the same TimeMember object whose collection
                                ' was just extended.
                                lvlItem.Tag = mvarSelectedItem
                                Exit For
                            End If
                        End If
                    Next
                End If

                RaiseEvent PropertyChanged(Me, QueryDesignerDataSource.PropertyEnum.ItemAdded, mvarSelectedItem)

                If Not lvlItem Is Nothing AndAlso lvlItem.IndentCount > -1 Then
                    ListViewControl_Selection(lvlItem.Index)
                Else
                    ListViewSelectItem()
                End If

            ' Any other selected type is ignored.
            Case Else
                Return
        End Select


    End Sub

    ''' <summary>
    ''' Returns Nothing when ptd has no MCPBaseElement or that base has no TimeMember_Member;
    ''' otherwise returns a new TimeMember over the base's time member with only MCPBaseElement set,
    ''' and this function adds no periods-to-date entries to it.
    ''' </summary>
    Private Function ClonePeriodsToDate(ByVal ptd As TimeMember) As TimeMember
        Dim lvl As Level = ptd.Level
        Dim tempMember As Object
        tempMember = ptd.MCPBaseElement
        If tempMember Is Nothing = False Then
            ' MCPBaseElement must hold a CPMember, because CType throws if it holds another type.
            If CType(tempMember, CPMember).TimeMember_Member Is Nothing = True Then Return Nothing

            Dim mbr As Member = CType(tempMember, CPMember).TimeMember_Member

            Dim cpmbr As CPMember = CType(tempMember, CPMember)

            Dim MojFormat As String = ""
            Dim MojPomak As String = ""
            Dim moj As Boolean = False
            Dim childOnKojuLeziMoj As CPMember
            If cpmbr.CPMemberOption = CPMember.CPOption.cpFormatiraj_kao Then
                MojFormat = cpmbr.MojFormat
                MojPomak = cpmbr.MojPomak
                childOnKojuLeziMoj = cpmbr
                moj = True
            End If
            If Not cpmbr.ParentCPMember Is Nothing Then
                ' traži Moj
                childOnKojuLeziMoj = cpmbr
                While Not childOnKojuLeziMoj.ParentCPMember Is Nothing
                    If childOnKojuLeziMoj.ParentCPMember.CPMemberOption = CPMember.CPOption.cpFormatiraj_kao Then
                        MojFormat = childOnKojuLeziMoj.ParentCPMember.MojFormat
                        MojPomak = childOnKojuLeziMoj.ParentCPMember.MojPomak
                        moj = True
                        Exit While
                    End If
                    childOnKojuLeziMoj = childOnKojuLeziMoj.ParentCPMember
                End While
            End If

            Dim paralelniPeriodDoDatuma As CPPeriodsToDate = New CPPeriodsToDate(CType(tempMember, CPMember).TimeMember_Member, lvl)

            ' Whichever value moj has, the returned TimeMember is built from the same time member
            ' and base element.
            If moj = True Then
                ' LI onda praviti vremensku varijablu
                Return New TimeMember(CType(tempMember, CPMember).TimeMember_Member, Nothing) With {.MCPBaseElement = cpmbr}

            Else
                Return New TimeMember(CType(tempMember, CPMember).TimeMember_Member, Nothing) With {.MCPBaseElement = cpmbr}
            End If

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Only a left mouse-up with a selection present does anything.
    ''' </summary>
    Private Sub OnMenuAggregate(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuAggregate.MouseUp
        If Not e.Button = Windows.Forms.MouseButtons.Left Then Exit Sub
        If mvarSelectedItem Is Nothing Then Exit Sub
        If sender.GetType Is GetType(ToolStripMenuItem) = False Then Exit Sub
        Dim toolstripMIAggregate As ToolStripMenuItem = sender

        Dim ProcessMouseEvents As Boolean = False
        Select Case True
            ' For a CPMember, work is handed to OnMenuCreateMember with the flag set; if that call
            ' throws, the exception is swallowed and the assignment after the Select clears the
            ' flag.
            Case mvarSelectedItem.GetType Is GetType(CPMember)
                Try
                    isCallFromMenuAggregate = True
                    OnMenuCreateMember(sender, e)
                    isCallFromMenuAggregate = False
                    Exit Sub
                Catch ex As Exception
                End Try
            ' For a RangeMember, DefaultAction toggles between cpParallelPeriod and cpNone, other
            ' values are left as they are, and the item's Text is refreshed from Caption.
            Case mvarSelectedItem.GetType Is GetType(RangeMember)
                Dim selectedRangeMember As RangeMember = mvarSelectedItem
                selectedRangeMember.ResetToolTip()
                If Me.ListViewControl.SelectedItems.Count > 0 Then
                    Dim lvlItem As System.Windows.Forms.ListViewItem
                    For Each lvlItem In Me.ListViewControl.SelectedItems
                        If Not lvlItem.Tag Is Nothing AndAlso lvlItem.Tag.GetType Is GetType(RangeMember) Then
                            If CType(lvlItem.Tag, RangeMember).UniqueName.Equals(selectedRangeMember.UniqueName) Then
                                Select Case selectedRangeMember.DefaultAction
                                    Case CPParallelPeriod.CPOption.cpParallelPeriod
                                        selectedRangeMember.DefaultAction = CPParallelPeriod.CPOption.cpNone
                                    Case CPParallelPeriod.CPOption.cpNone
                                        selectedRangeMember.DefaultAction = CPParallelPeriod.CPOption.cpParallelPeriod
                                End Select
                                lvlItem.Text = selectedRangeMember.Caption
                                lvlItem.Tag = selectedRangeMember
                            End If
                            ' Exit For sits outside the UniqueName test, so the loop stops at the
                            ' first selected RangeMember item even when its name does not match,
                            ' and the event is still raised.
                            Exit For
                        End If
                    Next
                    ' The event fires whenever at least one item was selected, whether or not a
                    ' toggle happened.
                    RaiseEvent PropertyChanged(Me, QueryDesignerDataSource.PropertyEnum.ItemAdded, mvarSelectedItem)
                End If
            ' TimeMember selections follow the same toggle as RangeMember, including stopping at
            ' the first TimeMember item found.
            Case mvarSelectedItem.GetType Is GetType(TimeMember)
                Dim selectedTimeMember As TimeMember = mvarSelectedItem
                selectedTimeMember.ResetToolTip()
                If Me.ListViewControl.SelectedItems.Count > 0 Then
                    Dim lvlItem As System.Windows.Forms.ListViewItem
                    For Each lvlItem In Me.ListViewControl.SelectedItems
                        If Not lvlItem.Tag Is Nothing AndAlso lvlItem.Tag.GetType Is GetType(TimeMember) Then
                            If CType(lvlItem.Tag, TimeMember).UniqueName.Equals(selectedTimeMember.UniqueName) Then
                                Select Case selectedTimeMember.DefaultAction
                                    Case CPParallelPeriod.CPOption.cpParallelPeriod
                                        selectedTimeMember.DefaultAction = CPParallelPeriod.CPOption.cpNone
                                    Case CPParallelPeriod.CPOption.cpNone
                                        selectedTimeMember.DefaultAction = CPParallelPeriod.CPOption.cpParallelPeriod
                                End Select
                                lvlItem.Text = selectedTimeMember.Caption
                                lvlItem.Tag = selectedTimeMember
                            End If
                            Exit For
                        End If
                    Next
                    RaiseEvent PropertyChanged(Me, QueryDesignerDataSource.PropertyEnum.ItemAdded, mvarSelectedItem)
                End If
            ' For a Level the flag is set and Exit Sub skips the final reset, so this method
            ' leaves it True on this path.
            Case mvarSelectedItem.GetType Is GetType(Level)
                isCallFromMenuAggregate = True
                OnMenuCreateMember(sender, e)
                Exit Sub
            ' A CPLevel is handed on without touching the flag, so OnMenuCreateMember sees
            ' whatever value the flag already had.
            Case mvarSelectedItem.GetType Is GetType(CPLevel)
                OnMenuCreateMember(sender, e)
                Exit Sub
        End Select
        ' Reached after the RangeMember and TimeMember toggles, for unmatched types, and after a
        ' swallowed exception in the CPMember case.
        isCallFromMenuAggregate = False
    End Sub


#End Region

End Class
End Namespace
