' Keeps the OLAP objects stored in the designer list view's item Tags in step with their
' checkboxes: each ItemChecked event writes the item's checked state into the Tag object's
' IsIncluded flag. A run of ItemChecked events is treated as one user action: the shared fields
' passCount, selectedCount and FirstPass count the passes, and PropertyChanged with ItemAdded is
' raised only on the pass that completes the run. Before a measure is unchecked, the user is asked
' to confirm if other measures' expressions reference it and it is not from the server. The user's
' change can be undone under BlocCheckedChange, so the event that the undo fires is ignored. The
' second handler follows the same path but measures each run against the current selected count.
#Region "Imports"

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ContextSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.SpClientCommon.Enums
Imports GarroTix.Connectors.MSOlap80.SpClientCommon
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
#End Region

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class QueryDesignerDataSource
        Inherits AdomdControlBase.BaseToolBarListView

#Region "       ------------------------------ Handle new Added or Modified List items --------------------------------"

        ''' <summary>
        ''' Runs for every checkbox change on ListViewControl, whether from a click or from code
        ''' setting Checked. The flow is: gate checks, pass counting, updating the Tag object, then
        ''' one notification when the run completes.
        ''' </summary>
        Private Sub ListViewItemCheckedChamged(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.ItemChecked

            ' A False CheckListItem consumes exactly this one event: the flag flips back to True
            ' and nothing else runs, so the next change is handled normally.
            If (CheckListItem = False) Then

                CheckListItem = True
                Exit Sub
            End If

            Dim msg As String = ""
            Dim StillChecked As Boolean = False
            Dim IsItemChecked As Boolean

            ' Marks that a checked change is being processed; the two guarded exits below and the
            ' normal end of the method set it back to False.
            IsListViewItemCheckedChamged = True

            ' To avoid multiple selection change code executions
            If ListViewControl.SelectedItems.Count < 0 Then
                IsListViewItemCheckedChamged = (False)
                Exit Sub
            End If

            ' BlocCheckedChange is raised around the revert further down, so the nested
            ' ItemChecked that assigning LvItem.Checked fires returns here without counting a pass
            ' or touching the model.
            If BlocCheckedChange = True Then
                IsListViewItemCheckedChamged = (False)
                Exit Sub
            End If

            If sender Is Nothing Then
                Exit Sub
            End If
            ' The comparison is on the exact runtime type, so a sender whose class derives from
            ' ListView also leaves here.
            If sender.GetType Is GetType(System.Windows.Forms.ListView) = False Then
                Exit Sub
            End If

            Dim ListView As System.Windows.Forms.ListView

            ListView = DirectCast(sender, System.Windows.Forms.ListView)

            Dim param As ItemCheckedEventArgs
            ' DirectCast fits because the method handles ItemChecked, so e is expected to be
            ' ItemCheckedEventArgs; any other type would throw InvalidCastException.
            param = DirectCast(e, ItemCheckedEventArgs)

            If param.Item Is Nothing Then
                Exit Sub
            End If
            If param.Item.GetType Is GetType(System.Windows.Forms.ListViewItem) = False Then
                Exit Sub
            End If

            Dim LvItem As ListViewItem
            LvItem = param.Item

            ' passCount persists across events and counts how many events of the current run have
            ' arrived; it returns to 0 only when a run completes.
            passCount += 1

            ' Debug.Print is compiled only into builds with DEBUG defined and does not affect
            ' behaviour.
            Debug.Print("passCount >" & passCount.ToString)

            ' On the first event, the expected number of events is computed once and stored in
            ' selectedCount; later events compare against that stored value while FirstPass stays
            ' False.
            If FirstPass = True Then
                selectedCount = ListViewControl.SelectedItems.Count
                ' A baseline of one event for the clicked item itself; if that item is not among
                ' the selected items, the run is just this event.
                WillBeSteps = 1

                Dim selfound = False
                For Each sitem As ListViewItem In ListViewControl.SelectedItems
                    If LvItem.Index = sitem.Index Then
                        selfound = True
                        Exit For
                    End If
                Next
                ' Each selected item whose checkbox differs from the clicked item's new state adds
                ' one expected event; the clicked item never counts itself. Example: A, B and C
                ' are selected, A was just checked, B is unchecked and C is checked, so
                ' WillBeSteps is 1 + 1 = 2.
                If selfound = True Then
                    For Each sitem As ListViewItem In ListViewControl.SelectedItems
                        If LvItem.Checked <> ListViewControl.Items(sitem.Index).Checked Then
                            WillBeSteps += 1
                        End If
                    Next
                End If
                selectedCount = WillBeSteps
                FirstPass = False
            End If

            ' Continuing the example with selectedCount 2: the first event gives passCount 1 and
            ' StillChecked True. The second gives passCount 2, which completes the run, resets
            ' passCount to 0 and lets the notification below fire.
            If passCount >= selectedCount Then
                StillChecked = False
                passCount = 0
            Else
                StillChecked = True
            End If

            IsItemChecked = CBool(LvItem.Checked)

            If IsItemChecked = True OrElse IsItemChecked = False Then

                ' 1) Get a reference to associated object

                If LvItem.Tag IsNot Nothing Then
                    ' Items with no Tag change no model object and raise no notification, although
                    ' passCount has already advanced.
                    Dim olapItem As Object
                    olapItem = LvItem.Tag

                    ' 2) Test for known Modelage objects
                    Select Case True

                        ' Select Case True takes the first Case whose test is True, and each test
                        ' compares the exact runtime type. An instance of a subclass of these
                        ' types matches no case and is left unchanged, yet it still gets the
                        ' notification below.
                        Case olapItem.GetType Is GetType(Member)
                            DirectCast(olapItem, Member).IsIncluded = IsItemChecked

                        ' For CPMember, checking also makes the member visible, while unchecking
                        ' only clears IsIncluded and leaves IsVisible as it was.
                        Case olapItem.GetType Is GetType(CPMember)
                            If IsItemChecked = True Then
                                DirectCast(olapItem, CPMember).IsVisible = CBool(IsItemChecked)
                            End If
                            DirectCast(olapItem, CPMember).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(CPLevel)
                            DirectCast(olapItem, CPLevel).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(TimeMember)
                            DirectCast(olapItem, TimeMember).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(RangeMember)
                            DirectCast(olapItem, RangeMember).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(Level)
                            DirectCast(olapItem, Level).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(Measure)

                            Dim haCheckedYimeMemberChecked As Boolean = False

                            ' The reference scan runs only on uncheck and only when the list holds
                            ' more than one item, since a single item has no other measure that
                            ' could reference it.
                            If ListView.Items.Count > 1 And IsItemChecked = False Then

                                haCheckedYimeMemberChecked = False

                                For Each lstItem As ListViewItem In ListView.Items
                                    ' List items without a Tag object are skipped here.
                                    If lstItem.Tag IsNot Nothing AndAlso lstItem.Tag.GetType Is GetType(Measure) Then
                                        Dim LvMeasure =
                                            DirectCast(lstItem.Tag, Measure)
                                        ' The measure being unchecked is skipped by its
                                        ' UniqueName, so it is never tested against its own
                                        ' expression.
                                        If LvMeasure.UniqueName <> DirectCast(olapItem, Measure).UniqueName Then

                                            ' If user is unchecking a measure that is referenced by other measures defined
                                            ' on the client (custom measures), a warning is displayed
                                            If LvMeasure.MemberExpression.
                                                    Contains(DirectCast(olapItem, Measure).UniqueName) = True AndAlso
                                                       IsMeasureFromServer(DirectCast(olapItem, Measure)) = False Then

                                                ' The prompt shows the unchecked measure's
                                                ' UniqueName and then the referencing measure's
                                                ' UniqueName, each on its own indented line, between
                                                ' the localized resource texts.
                                                msg = My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE & " " & vbCrLf & vbCrLf &
                                           "               " & DirectCast(olapItem, Measure).UniqueName & " " &
                                            vbCrLf & vbCrLf &
                                           My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_1 & vbCrLf & vbCrLf &
                                             "               " & DirectCast(lstItem.Tag, Measure).UniqueName & " " &
                                             vbCrLf & vbCrLf &
                                           My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_2 & "." &
                                           vbCrLf & vbCrLf &
                                           My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_3 & "." & vbCrLf &
                                           My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_3_1 & "?"

                                                ' Yes hides the measure and continues scanning, so a
                                                ' measure referenced by several others prompts once
                                                ' per referencing item; after the scan, the uncheck
                                                ' proceeds to IsIncluded below.
                                                If MessageBox.Show(msg, "CubePlayer", MessageBoxButtons.YesNo,
                                                                   MessageBoxIcon.Question) =
                                                    DialogResult.Yes Then
                                                    DirectCast(olapItem, Measure).IsVisible = False
                                                Else
                                                    ' No undoes the user's change: the checkbox is set
                                                    ' back under BlocCheckedChange so the nested event
                                                    ' is ignored. The method then leaves before
                                                    ' IsIncluded changes or any notification is raised.
                                                    BlocCheckedChange = True
                                                    LvItem.Checked = Not IsItemChecked
                                                    BlocCheckedChange = False

                                                    Exit Sub
                                                End If

                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            ' As with CPMember, checking a measure makes it visible, which also
                            ' reverses an earlier IsVisible = False set through the prompt above.
                            If IsItemChecked = True Then
                                DirectCast(olapItem, Measure).IsVisible = IsItemChecked
                            End If
                            DirectCast(olapItem, Measure).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(Heirarchy)
                            DirectCast(olapItem, Heirarchy).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(MeasureGroup)
                            DirectCast(olapItem, MeasureGroup).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(CPMeasureGroup)
                            DirectCast(olapItem, CPMeasureGroup).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(LocalCalculatedMember)
                            DirectCast(olapItem, LocalCalculatedMember).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(LocalCalculatedSet)
                            DirectCast(olapItem, LocalCalculatedSet).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(NamedSet)
                            DirectCast(olapItem, NamedSet).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(DesignerInnerQuery)
                            DirectCast(olapItem, DesignerInnerQuery).IsIncluded = IsItemChecked

                    End Select

                    ' Once all passes are done, notify the change of the item

                    If StillChecked = False Then
                        ' Raised with ItemAdded for both check and uncheck, once per completed
                        ' run, and it carries only the Tag object of the event that completed the
                        ' run, not every item in it.
                        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, olapItem)

                        ' The mouse tracking flags are cleared only when a run completes, so
                        ' intermediate events of a multi-item change leave them as they were.
                        IsMouseDown = False
                        IsMouseOnCheckBoxDown = False

                    End If
                End If
            End If

            ' Reached on normal completion, including items with no Tag, but not after the
            ' declined-measure exit above.
            IsListViewItemCheckedChamged = False

        End Sub

        ' Former version of the handler, without the first pass step counting;
        ' it counts the passes against the selected items only.

        Private Sub ListViewItemCheckedChamged_Bckup(ByVal sender As Object, ByVal e As EventArgs)

            Dim msg As String = ""
            Dim StillChecked As Boolean = False
            Dim IsItemChecked As Boolean

            IsListViewItemCheckedChamged = True

            ' To avoid multiple selection change code executions
            If ListViewControl.SelectedItems.Count < 0 Then
                IsListViewItemCheckedChamged = (False)
                Exit Sub
            End If

            If BlocCheckedChange = True Then
                IsListViewItemCheckedChamged = (False)
                Exit Sub
            End If

            If sender Is Nothing Then
                Exit Sub
            End If
            If sender.GetType Is GetType(System.Windows.Forms.ListView) = False Then
                Exit Sub
            End If

            Dim ListView As System.Windows.Forms.ListView

            ListView = DirectCast(sender, System.Windows.Forms.ListView)

            Dim param As ItemCheckedEventArgs
            param = DirectCast(e, ItemCheckedEventArgs)

            If param.Item Is Nothing Then
                Exit Sub
            End If
            If param.Item.GetType Is GetType(System.Windows.Forms.ListViewItem) = False Then
                Exit Sub
            End If

            Dim LvItem As ListViewItem
            LvItem = param.Item

            passCount += 1

            Debug.Print("passCount >" & passCount.ToString)

            ' Here the expected count is re-read from SelectedItems on every event, so a run is as
            ' long as the current selection. Example: three selected items give StillChecked True
            ' on passes 1 and 2 and complete on pass 3; with nothing selected, the count is 0 and
            ' the first event completes at once.
            selectedCount = ListViewControl.SelectedItems.Count

            If passCount >= selectedCount Then
                StillChecked = False
                passCount = 0
            Else
                StillChecked = True
            End If

            IsItemChecked = CBool(LvItem.Checked)

            If IsItemChecked = True OrElse IsItemChecked = False Then

                ' 1) Get a reference to associated object

                If LvItem.Tag IsNot Nothing Then
                    Dim olapItem As Object
                    olapItem = LvItem.Tag

                    ' 2) Test for known Modelage objects
                    Select Case True

                        ' Same exact-type dispatch as above, but MeasureGroup and CPMeasureGroup
                        ' have no case here, so their Tag objects keep IsIncluded unchanged while
                        ' the notification is still raised.
                        Case olapItem.GetType Is GetType(Member)
                            DirectCast(olapItem, Member).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(CPMember)
                            If IsItemChecked = True Then
                                DirectCast(olapItem, CPMember).IsVisible = CBool(IsItemChecked)
                            End If
                            DirectCast(olapItem, CPMember).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(CPLevel)
                            DirectCast(olapItem, CPLevel).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(TimeMember)
                            DirectCast(olapItem, TimeMember).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(RangeMember)
                            DirectCast(olapItem, RangeMember).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(Level)
                            DirectCast(olapItem, Level).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(Measure)

                            Dim haCheckedYimeMemberChecked As Boolean = False

                            ' Same reference scan as above: it runs only when unchecking a measure
                            ' in a list of more than one item.
                            If ListView.Items.Count > 1 And IsItemChecked = False Then

                                haCheckedYimeMemberChecked = False

                                For Each lstItem As ListViewItem In ListView.Items
                                    If lstItem.Tag.GetType Is GetType(Measure) Then
                                        Dim LvMeasure =
                                            DirectCast(lstItem.Tag, Measure)
                                        If LvMeasure.UniqueName <> DirectCast(olapItem, Measure).UniqueName Then

                                            ' If user is unchecking a measure that is referenced by other measures defined
                                            ' on the client (custom measures), a warning is displayed
                                            If LvMeasure.MemberExpression.
                                                    Contains(DirectCast(olapItem, Measure).UniqueName) = True AndAlso
                                                       IsMeasureFromServer(DirectCast(olapItem, Measure)) = False Then

                                                msg = My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE & " " & vbCrLf & vbCrLf &
                                           "               " & DirectCast(olapItem, Measure).UniqueName & " " &
                                            vbCrLf & vbCrLf &
                                           My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_1 & vbCrLf & vbCrLf &
                                             "               " & DirectCast(lstItem.Tag, Measure).UniqueName & " " &
                                             vbCrLf & vbCrLf &
                                           My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_2 & "." &
                                           vbCrLf & vbCrLf &
                                           My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_3 & "." & vbCrLf &
                                           My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_3_1 & "?"

                                                ' Yes hides the measure and keeps scanning; No leads
                                                ' to the revert below.
                                                If MessageBox.Show(msg, "CubePlayer", MessageBoxButtons.YesNo,
                                                                   MessageBoxIcon.Question) =
                                                    DialogResult.Yes Then
                                                    DirectCast(olapItem, Measure).IsVisible = False
                                                Else
                                                    ' Same revert under BlocCheckedChange as above; the
                                                    ' early exit skips the notification even if this
                                                    ' event would have completed the run.
                                                    BlocCheckedChange = True
                                                    LvItem.Checked = Not IsItemChecked
                                                    BlocCheckedChange = False

                                                    Exit Sub
                                                End If

                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            If IsItemChecked = True Then
                                DirectCast(olapItem, Measure).IsVisible = IsItemChecked
                            End If
                            DirectCast(olapItem, Measure).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(Heirarchy)
                            DirectCast(olapItem, Heirarchy).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(LocalCalculatedMember)
                            DirectCast(olapItem, LocalCalculatedMember).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(LocalCalculatedSet)
                            DirectCast(olapItem, LocalCalculatedSet).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(NamedSet)
                            DirectCast(olapItem, NamedSet).IsIncluded = IsItemChecked

                        Case olapItem.GetType Is GetType(DesignerInnerQuery)
                            DirectCast(olapItem, DesignerInnerQuery).IsIncluded = IsItemChecked

                    End Select

                    ' Once all passes are done, notify the change of the item

                    If StillChecked = False Then
                        ' One ItemAdded per completed run, carrying this event's Tag object,
                        ' followed by clearing the mouse tracking flags.
                        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, olapItem)

                        IsMouseDown = False
                        IsMouseOnCheckBoxDown = False

                    End If
                End If
            End If

            IsListViewItemCheckedChamged = False

        End Sub

#End Region

    End Class

End Namespace
