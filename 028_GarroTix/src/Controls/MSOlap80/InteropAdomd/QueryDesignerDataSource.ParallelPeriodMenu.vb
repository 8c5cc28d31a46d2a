' Handles a left-button release on the parallel-period menu entry by opening a FormParallelPeriod
' dialog for the item held in mvarSelectedItem and writing the dialog's result back into the
' matching selected row of the list view. The handler branches on the exact runtime type of that
' item (CPMember, Member, TimeMember or RangeMember). Each branch builds the dialog, shows it
' modally over CPParentForm or over the control itself, and reads DialogOk and CPParallelPeriods
' before closing and disposing the form. Only after that does it touch the list, matching rows by
' the type of their Tag and by UniqueName and rewriting the first match with a new tag and icon.
' Each dialog that closes with DialogOk leads to a PropertyChanged event with ItemAdded, and the
' TimeMember and RangeMember branches then reselect a row.
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
   Partial Public Class QueryDesignerDataSource
      Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region "Declarations"

#End Region

#Region "Events"

        ''' <summary>
        ''' Runs on MouseUp rather than Click, so the button has to be checked by hand. The handler
        ''' expects mvarSelectedItem to be set, because GetType is called on it with no guard.
        ''' </summary>
        Private Sub OnMenuParallelPeriod(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuTimeFunction_ParallelPeriod.MouseUp
            ' Right and middle button releases leave everything unchanged.
            If e.Button <> Windows.Forms.MouseButtons.Left Then
                Exit Sub
            End If

            ' The check uses GetType Is with the exact type, so an object of a derived type
            ' matches none of the four branches and the handler does nothing.
            If mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember) Then
                ' This wrapped member may be Nothing. Both paths below then end without doing
                ' anything.
                Dim uMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).TimeMember_Member
                ' The same selected object is cast a second time so that its option and its chain
                ' of ParentCPMember can be read. uMember is the wrapped member inside it.
                Dim oCPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = CType(mvarSelectedItem, CPMember)
                ' These values are filled from the item itself, or from the nearest ancestor that
                ' carries the parallel-period option.
                Dim nMojFormat As String = ""
                Dim nMojPomak As String = ""
                Dim bCPFound As Boolean = False
                ' The item's own option is checked first. The ancestor walk below can overwrite
                ' the values taken here. For example, if both the item and its parent carry the
                ' option, the parent's format and offset end up in the two strings.
                If oCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.cpOption.cpOptParallelPeriod Then
                    nMojFormat = oCPMember.MojFormat
                    nMojPomak = oCPMember.MojPomak
                    Dim pCPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = oCPMember
                    bCPFound = True
                End If
                ' The loop climbs ParentCPMember one level at a time and stops at the first
                ' ancestor that has the option. For a chain A to B to C where only C has it, B is
                ' tested and fails, the walk moves to B, then C is found and the loop exits. The
                ' chain must end in Nothing for the loop to finish.
                If Not (oCPMember.ParentCPMember Is Nothing) Then
                    Dim oCPMember2 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = oCPMember
                    Do While Not (oCPMember2.ParentCPMember Is Nothing)
                        If oCPMember2.ParentCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.cpOption.cpOptParallelPeriod Then
                            nMojFormat = oCPMember2.ParentCPMember.MojFormat
                            nMojPomak = oCPMember2.ParentCPMember.MojPomak
                            bCPFound = True
                            Exit Do
                        End If
                        oCPMember2 = oCPMember2.ParentCPMember
                    Loop
                End If
                ' When the option is found on the item or on any ancestor, this path always leaves
                ' the handler at its end. The plain time-member path below therefore runs only for
                ' CPMembers with no parallel-period option anywhere in their chain.
                If bCPFound Then
                    Dim bExistVirtualCPMember As Boolean = True
                    If bExistVirtualCPMember Then
                        Dim bDialogOk As Boolean = False
                        Dim oAxisCPParallelPeriods As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods = Nothing
                        If uMember Is Nothing Then Exit Sub
                        If Not (oCPMember Is Nothing) Then
                            ' The CPMember is recorded as the origin of the wrapped member before
                            ' the dialog is built. The dialog then receives both objects.
                            uMember.CPMemberOrigin = oCPMember
                        End If
                        Dim oFrmParallelPeriod As New FormParallelPeriod(uMember, oCPMember)
                        oFrmParallelPeriod.ImageList16 = Me.ImageList16
                        oFrmParallelPeriod.ImageList16Olap = Me.ImageList16Olap
                        oFrmParallelPeriod.SetButtonIcons()
                        ' ShowDialog blocks until the user closes the form. The owner is the
                        ' parent form when one is set, otherwise this control. SendToBack and
                        ' BringToFront afterwards put the owner back on top.
                        If Not (Me.CPParentForm Is Nothing) Then
                            oFrmParallelPeriod.ShowDialog(Me.CPParentForm)
                            oFrmParallelPeriod.SendToBack()
                            Me.CPParentForm.BringToFront()
                        Else
                            oFrmParallelPeriod.ShowDialog(Me)
                            oFrmParallelPeriod.SendToBack()
                            Me.BringToFront()
                        End If
                        ' Both results are captured while the form still exists. The collection
                        ' reference is kept in a local variable so it can be used after Close and
                        ' Dispose.
                        If oFrmParallelPeriod.DialogOk Then
                            bDialogOk = True
                            oAxisCPParallelPeriods = oFrmParallelPeriod.CPParallelPeriods
                        End If
                        oFrmParallelPeriod.Close()
                        oFrmParallelPeriod.Dispose()
                        oFrmParallelPeriod = Nothing
                        ' Cancelling the dialog changes no row and raises no event.
                        If Not bDialogOk Then
                            Exit Sub
                        End If
                        ' Rows are rewritten only when a non-empty collection came back and
                        ' something is selected. An OK with an empty or missing collection still
                        ' raises PropertyChanged but leaves the list as it was.
                        If Not (oAxisCPParallelPeriods Is Nothing) AndAlso (oAxisCPParallelPeriods.Count > 0) AndAlso (Me.ListViewControl.SelectedItems.Count > 0) Then
                            Dim oListViewItem As System.Windows.Forms.ListViewItem
                            For Each oListViewItem In Me.ListViewControl.SelectedItems
                                If Not (oListViewItem.Tag Is Nothing) AndAlso oListViewItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember) Then
                                    ' Here the row is matched on the CPMember's own UniqueName,
                                    ' and Exit For limits the change to the first matching
                                    ' selected row.
                                    If CType(oListViewItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).UniqueName.Equals(oCPMember.UniqueName) Then
                                        ' A new TimeMember wraps the plain member. MCPBaseElement
                                        ' keeps the CPMember, which the TimeMember branch later
                                        ' puts back as the row's tag when the periods are cleared.
                                        Dim ooMember As New TimeMember(uMember, Nothing)

                                        ooMember.CPParallelPeriods = oAxisCPParallelPeriods
                                        ooMember.MCPBaseElement = oCPMember
                                        ' The outer check already required a non-empty collection,
                                        ' so the row always ends up with the PP_Member icon.
                                        oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Time_Member
                                        If ooMember.CPParallelPeriods.Count > 0 Then
                                            oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.PP_Member
                                        End If
                                        ' After this the row carries a TimeMember. The next use of
                                        ' this menu on the same row therefore goes to the
                                        ' TimeMember branch.
                                        oListViewItem.Tag = ooMember
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        ' The event carries the originally selected CPMember, not the new
                        ' TimeMember.
                        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, mvarSelectedItem)
                    End If
                    Exit Sub
                End If

                ' This path is for a CPMember with no parallel-period option in its chain. The
                ' dialog opens only when the wrapped member belongs to a time dimension; otherwise
                ' the handler ends silently.
                If Not (CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).TimeMember_Member Is Nothing) Then
                    If uMember.Dimension.IsTimeDimension Then
                        Dim bDialogOk As Boolean = False
                        Dim oAxisCPParallelPeriods As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods = Nothing
                        ' No CPMember is passed to the dialog here, and no origin is set on the
                        ' member.
                        Dim oFrmParallelPeriod As New FormParallelPeriod(uMember, Nothing)
                        oFrmParallelPeriod.ImageList16 = Me.ImageList16
                        oFrmParallelPeriod.ImageList16Olap = Me.ImageList16Olap
                        oFrmParallelPeriod.SetButtonIcons()
                        If Not (Me.CPParentForm Is Nothing) Then
                            oFrmParallelPeriod.ShowDialog(Me.CPParentForm)
                            oFrmParallelPeriod.SendToBack()
                            Me.CPParentForm.BringToFront()
                        Else
                            oFrmParallelPeriod.ShowDialog(Me)
                            oFrmParallelPeriod.SendToBack()
                            Me.BringToFront()
                        End If
                        If oFrmParallelPeriod.DialogOk Then
                            bDialogOk = True
                            oAxisCPParallelPeriods = oFrmParallelPeriod.CPParallelPeriods
                        End If
                        oFrmParallelPeriod.Close()
                        oFrmParallelPeriod.Dispose()
                        oFrmParallelPeriod = Nothing
                        If Not bDialogOk Then
                            Exit Sub
                        End If
                        If Not (oAxisCPParallelPeriods Is Nothing) AndAlso (oAxisCPParallelPeriods.Count > 0) AndAlso (Me.ListViewControl.SelectedItems.Count > 0) Then
                            Dim oListViewItem As System.Windows.Forms.ListViewItem
                            For Each oListViewItem In Me.ListViewControl.SelectedItems
                                If Not (oListViewItem.Tag Is Nothing) AndAlso oListViewItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember) Then
                                    ' Unlike the first path, the row's CPMember is compared with
                                    ' the wrapped member's UniqueName, not with its own.
                                    If CType(oListViewItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).UniqueName.Equals(uMember.UniqueName) Then
                                        Dim ooMember As New TimeMember(uMember, Nothing)
                                        ooMember.CPParallelPeriods = oAxisCPParallelPeriods
                                        ' The CPMember is still stored as the base element, so
                                        ' clearing the periods later restores the CPMember tag.
                                        ooMember.MCPBaseElement = oCPMember
                                        oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Time_Member
                                        If ooMember.CPParallelPeriods.Count > 0 Then
                                            oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.PP_Member
                                        End If
                                        oListViewItem.Tag = ooMember
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, mvarSelectedItem)

                    End If
                End If
            ElseIf mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                ' A plain member is handled only when it belongs to a time dimension; other
                ' members leave the handler without any effect.
                Dim uMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                If uMember.Dimension.IsTimeDimension Then
                    Dim bDialogOk As Boolean = False
                    Dim oAxisCPParallelPeriods As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods = Nothing
                    Dim oFrmParallelPeriod As New FormParallelPeriod(uMember, Nothing)
                    oFrmParallelPeriod.ImageList16 = Me.ImageList16
                    oFrmParallelPeriod.ImageList16Olap = Me.ImageList16Olap
                    oFrmParallelPeriod.SetButtonIcons()
                    If Not (Me.CPParentForm Is Nothing) Then
                        oFrmParallelPeriod.ShowDialog(Me.CPParentForm)
                        oFrmParallelPeriod.SendToBack()
                        Me.CPParentForm.BringToFront()
                    Else
                        oFrmParallelPeriod.ShowDialog(Me)
                        oFrmParallelPeriod.SendToBack()
                        Me.BringToFront()
                    End If
                    If oFrmParallelPeriod.DialogOk Then
                        bDialogOk = True
                        oAxisCPParallelPeriods = oFrmParallelPeriod.CPParallelPeriods
                    End If
                    ' The z-order is restored a second time after the results are read, just
                    ' before the form is closed.
                    If Not (Me.CPParentForm Is Nothing) Then
                        oFrmParallelPeriod.SendToBack()
                        Me.CPParentForm.BringToFront()
                    Else
                        oFrmParallelPeriod.SendToBack()
                        Me.BringToFront()
                    End If
                    oFrmParallelPeriod.Close()
                    oFrmParallelPeriod.Dispose()
                    oFrmParallelPeriod = Nothing
                    If Not bDialogOk Then
                        Exit Sub
                    End If
                    If Not (oAxisCPParallelPeriods Is Nothing) AndAlso (oAxisCPParallelPeriods.Count > 0) AndAlso (Me.ListViewControl.SelectedItems.Count > 0) Then
                        Dim oListViewItem As System.Windows.Forms.ListViewItem
                        For Each oListViewItem In Me.ListViewControl.SelectedItems
                            ' Only rows whose Tag is exactly a Member are considered, so a row
                            ' that is already wrapped does not match here.
                            If Not (oListViewItem.Tag Is Nothing) AndAlso oListViewItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                                If CType(oListViewItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName.Equals(uMember.UniqueName) Then
                                    ' No base element is set, so clearing the periods later
                                    ' through the TimeMember branch returns the row to this plain
                                    ' Member.
                                    Dim ooMember As New TimeMember(uMember, Nothing)
                                    ooMember.CPParallelPeriods = oAxisCPParallelPeriods
                                    oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Time_Member
                                    If ooMember.CPParallelPeriods.Count > 0 Then
                                        oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.PP_Member
                                    End If
                                    oListViewItem.Tag = ooMember
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, mvarSelectedItem)
                End If
            ElseIf mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember) Then
                ' The item is already wrapped. The dialog is built from the TimeMember alone and
                ' the result replaces or clears its periods in place.
                Dim uTimeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                Dim bDialogOk As Boolean = False
                Dim oAxisCPParallelPeriods As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods = Nothing
                Dim oFrmParallelPeriod As New FormParallelPeriod(uTimeMember)
                oFrmParallelPeriod.ImageList16 = Me.ImageList16
                oFrmParallelPeriod.ImageList16Olap = Me.ImageList16Olap
                oFrmParallelPeriod.SetButtonIcons()
                If Not (Me.CPParentForm Is Nothing) Then
                    oFrmParallelPeriod.ShowDialog(Me.CPParentForm)
                    oFrmParallelPeriod.SendToBack()
                    Me.CPParentForm.BringToFront()
                Else
                    oFrmParallelPeriod.ShowDialog(Me)
                    oFrmParallelPeriod.SendToBack()
                    Me.BringToFront()
                End If
                If oFrmParallelPeriod.DialogOk Then
                    bDialogOk = True
                    oAxisCPParallelPeriods = oFrmParallelPeriod.CPParallelPeriods
                End If
                If Not (Me.CPParentForm Is Nothing) Then
                    oFrmParallelPeriod.SendToBack()
                    Me.CPParentForm.BringToFront()
                Else
                    oFrmParallelPeriod.SendToBack()
                    Me.BringToFront()
                End If
                oFrmParallelPeriod.Close()
                oFrmParallelPeriod.Dispose()
                oFrmParallelPeriod = Nothing
                If Not bDialogOk Then
                    Exit Sub
                End If
                ' The variable is declared outside the loop so the processed row is still
                ' available for reselection after the loop. It stays Nothing when nothing is
                ' selected.
                Dim oListViewItem As System.Windows.Forms.ListViewItem = Nothing
                If Me.ListViewControl.SelectedItems.Count > 0 Then
                    For Each oListViewItem In Me.ListViewControl.SelectedItems
                        If Not (oListViewItem.Tag Is Nothing) Then
                            If oListViewItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember) Then
                                If CType(oListViewItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember).UniqueName.Equals(uTimeMember.UniqueName) Then
                                    ' There are three outcomes. A non-empty collection replaces
                                    ' the periods. An empty collection clears them and may unwrap
                                    ' the row. A missing collection also clears them and unwraps
                                    ' to the plain Member.
                                    If Not (oAxisCPParallelPeriods Is Nothing) Then
                                        If oAxisCPParallelPeriods.Count > 0 Then
                                            uTimeMember.CPParallelPeriods = oAxisCPParallelPeriods
                                            ' The icon shows whether periods-to-dates also exist.
                                            ' With 2 parallel periods and 1 period-to-date the row
                                            ' gets PP_PTD_Member; with no periods-to-date it gets
                                            ' PP_Member.
                                            If uTimeMember.CPPeriodsToDates.Count > 0 Then
                                                oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.PP_PTD_Member
                                            Else
                                                oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.PP_Member
                                            End If
                                            oListViewItem.Tag = uTimeMember
                                            oListViewItem.Text = uTimeMember.Caption
                                        Else
                                            ' The row is unwrapped only when no periods-to-dates
                                            ' remain. For example, if 2 periods-to-dates are left,
                                            ' the icon becomes PTD_Member and the tag stays the
                                            ' TimeMember.
                                            uTimeMember.CPParallelPeriods.Clear()
                                            If uTimeMember.CPPeriodsToDates.Count = 0 Then
                                                oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Time_Member
                                                ' A TimeMember created from a CPMember goes back to
                                                ' that CPMember as its tag. The row text is not
                                                ' changed in that case.
                                                If Not (uTimeMember.MCPBaseElement Is Nothing) Then
                                                    Try
                                                        ' Any exception during the assignment is ignored,
                                                        ' and the row keeps its TimeMember tag.
                                                        oListViewItem.Tag = uTimeMember.MCPBaseElement
                                                    Catch ex As Exception
                                                    End Try
                                                Else
                                                    oListViewItem.Tag = uTimeMember.Member
                                                    oListViewItem.Text = uTimeMember.Caption
                                                End If
                                            Else
                                                oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.PTD_Member
                                                oListViewItem.Tag = uTimeMember
                                                oListViewItem.Text = uTimeMember.Caption
                                            End If
                                        End If
                                    Else
                                        ' Unlike the empty-collection case, this path never
                                        ' restores MCPBaseElement; the row falls back to the
                                        ' wrapped Member.
                                        uTimeMember.CPParallelPeriods.Clear()
                                        If uTimeMember.CPPeriodsToDates.Count = 0 Then
                                            oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Time_Member
                                            oListViewItem.Tag = uTimeMember.Member
                                            oListViewItem.Text = uTimeMember.Caption
                                        Else
                                            oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.PTD_Member
                                            oListViewItem.Tag = uTimeMember
                                            oListViewItem.Text = uTimeMember.Caption
                                        End If
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
                ' The tooltip is reset and the event raised even when no selected row matched.
                uTimeMember.ResetToolTip()
                RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, mvarSelectedItem)
                ' The processed row is reselected by its index. When there is no row,
                ' ListViewSelectItem picks the selection instead.
                If Not (oListViewItem Is Nothing) AndAlso (oListViewItem.IndentCount > -1) Then
                    ListViewControl_Selection(oListViewItem.Index)
                Else
                    Me.ListViewSelectItem()
                End If
            ElseIf mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember) Then
                ' For a range outside a time dimension, the dialog is skipped, but the tooltip
                ' reset, the event and the reselection below still run.
                Dim uRangeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                Dim oListViewItem As System.Windows.Forms.ListViewItem = Nothing
                If uRangeMember.Dimension.IsTimeDimension Then
                    Dim bDialogOk As Boolean = False
                    Dim oAxisCPParallelPeriods As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods = Nothing
                    ' Ranges use their own dialog constructor, which takes no CPMember.
                    Dim oFrmParallelPeriod As New FormParallelPeriod(uRangeMember)
                    oFrmParallelPeriod.ImageList16 = Me.ImageList16
                    oFrmParallelPeriod.ImageList16Olap = Me.ImageList16Olap
                    oFrmParallelPeriod.SetButtonIcons()
                    If Not (Me.CPParentForm Is Nothing) Then
                        oFrmParallelPeriod.ShowDialog(Me.CPParentForm)
                        oFrmParallelPeriod.SendToBack()
                        Me.CPParentForm.BringToFront()
                    Else
                        oFrmParallelPeriod.ShowDialog(Me)
                        oFrmParallelPeriod.SendToBack()
                        Me.BringToFront()
                    End If
                    If oFrmParallelPeriod.DialogOk Then
                        bDialogOk = True
                        oAxisCPParallelPeriods = oFrmParallelPeriod.CPParallelPeriods
                    End If
                    oFrmParallelPeriod.Close()
                    oFrmParallelPeriod.Dispose()
                    oFrmParallelPeriod = Nothing
                    If Not bDialogOk Then
                        Exit Sub
                    End If
                    ' Exit For sits after the UniqueName test, so the loop ends at the first
                    ' selected row tagged with a RangeMember, whether or not its name matched.
                    If Me.ListViewControl.SelectedItems.Count > 0 Then
                        For Each oListViewItem In Me.ListViewControl.SelectedItems
                            If Not (oListViewItem.Tag Is Nothing) Then
                                If oListViewItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember) Then
                                    If CType(oListViewItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).UniqueName.Equals(uRangeMember.UniqueName) Then
                                        If Not (oAxisCPParallelPeriods Is Nothing) Then
                                            If oAxisCPParallelPeriods.count > 0 Then
                                                ' A non-empty result does not change the row in
                                                ' place. The row is cloned, and the clone's
                                                ' RangeMember receives the periods and is added as a
                                                ' new row, while the original row is unchecked and
                                                ' excluded. The clone's Tag must be a RangeMember
                                                ' for this cast to work.
                                                Dim oListViewItem2 As System.Windows.Forms.ListViewItem = CloneListViewItem(oListViewItem)
                                                Dim uMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember = CType(oListViewItem2.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                                                uMember.CPParallelPeriods = oAxisCPParallelPeriods
                                                oListViewItem2.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.PP_Range
                                                oListViewItem2.Tag = uMember
                                                ' BeginUpdate holds back repainting until EndUpdate,
                                                ' so the unchecking, the added row and the event
                                                ' appear in the list as one change.
                                                Me.ListViewControl.BeginUpdate()
                                                ' The flag is raised only around the checkbox change
                                                ' and is lowered again before AddListItem runs.
                                                BlocCheckedChange = True
                                                oListViewItem.Checked = False
                                                CType(oListViewItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).IsIncluded = False
                                                BlocCheckedChange = False

                                                ' The variable now points at the newly added row, so
                                                ' the reselection after the loop targets that row
                                                ' rather than the original one.
                                                oListViewItem = AddListItem(uMember.Caption, uMember, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.PP_Range)

                                                ' This event is raised inside the update block with
                                                ' a zero property value and no item, before the
                                                ' ItemAdded event raised further down.
                                                RaiseEvent PropertyChanged(Me, 0, Nothing)
                                                Me.ListViewControl.EndUpdate()
                                            Else
                                                ' An empty result clears the periods on the selected
                                                ' range. The icon is first set to Time_Member_FromTo
                                                ' and then, because this branch only runs for time
                                                ' dimensions, replaced by PP_Range.
                                                uRangeMember.CPParallelPeriods.Clear()
                                                oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Time_Member_FromTo
                                                If uRangeMember.Dimension.IsTimeDimension Then
                                                    oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.PP_Range
                                                End If
                                                oListViewItem.Tag = uRangeMember
                                            End If
                                        Else
                                            ' A missing collection clears the periods and leaves
                                            ' the row with the Time_Member_FromTo icon.
                                            uRangeMember.CPParallelPeriods.Clear()
                                            oListViewItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Time_Member_FromTo
                                            oListViewItem.Tag = uRangeMember
                                        End If
                                    End If
                                    Exit For
                                End If
                            End If

                        Next
                    End If
                End If
                ' This runs for every RangeMember, whether or not the dialog was shown.
                uRangeMember.ResetToolTip()
                RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, mvarSelectedItem)
                If Not (oListViewItem Is Nothing) AndAlso (oListViewItem.IndentCount > -1) Then
                    ListViewControl_Selection(oListViewItem.Index)
                Else
                    Me.ListViewSelectItem()
                End If
            End If
        End Sub


#End Region

   End Class ' QueryDesignerDataSource ... class

End Namespace ' GarroTix.Controls.MSOlap80 ... namespace
