' Handles two context-menu commands of the query designer's data-source list: one adds a parallel
' calculated member for a level the user picks, the other adds a range running from the start of a
' level up to the clicked member. Both handlers read the source object from the menu item's Tag
' and branch on whether it is exactly a Member or a CPMember. Each branch builds the new element,
' adds it to ListViewControl and raises PropertyChanged with ItemsChanged. If the source already
' appears in the list, that item is unchecked and the source's IsIncluded is cleared while
' BlocCheckedChange is held True. Each handler ends by selecting the resulting item and calling
' EndUpdate.
#Region " Imports "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

#End Region

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class QueryDesignerDataSource
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

        ''' <summary>
        ''' Asks for a level of the clicked member's hierarchy through DialogSelectDimensionLevel,
        ''' then builds a parallel member for that level with CPMember.CreateCPParallelMember. It
        ''' appends that member to the list with the source as its MCPBaseElement. Cancelling the
        ''' dialog, or a dialog that yields no level, leaves the list untouched.
        ''' </summary>
        Private Sub ParallelMenuClicked(ByVal sender As Object, ByVal e As EventArgs)

            If sender Is Nothing Then Exit Sub
            ' The GetType comparison is exact, so a sender whose type derives from
            ' ToolStripMenuItem is ignored too.
            If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

            Dim tsmItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

            If tsmItem Is Nothing Then Exit Sub
            If tsmItem.Tag Is Nothing Then Exit Sub

            Dim strMessage As String

            If ListViewControl.SelectedItems.Count > 0 Then
                If ListViewControl.SelectedItems.Count > 1 Then
                    strMessage = ""
                End If
            End If

            Dim lfrom As Level
            Dim lto As Level

            Dim doneSelect As Boolean = True
            Dim hasAlreadyParallel As Boolean = False
            Dim itemSelect As ListViewItem = Nothing

            ' Select Case on a constant True runs the first Case whose Boolean expression is True,
            ' so the branch is picked by the exact runtime type of the Tag. A Tag of any other
            ' type matches no Case.
            Select Case doneSelect

                Case tsmItem.Tag.GetType Is GetType(Member)
                    Try
                        Dim mparent As Member = CType(tsmItem.Tag, Member)
                        Dim msg As String = ""

                        If mparent Is Nothing Then Exit Sub

                        'get the list of available levels  
                        Dim hierarchy As Heirarchy = mparent.Heirarchy
                        Dim srcDim As Dimension = hierarchy.Dimension

                        Dim dlg As New DialogSelectDimensionLevel(Cube)
                        dlg.ImageList16 = Me.ImageList16
                        dlg.ImageList16Olap = Me.ImageList16Olap
                        dlg.InitialiseControlState1(srcDim.UniqueName, hierarchy.UniqueName)
                        dlg.InitColors()
                        ' The call is modal, so execution waits here until the dialog closes; only
                        ' a confirmed dialog supplies a level.
                        dlg.ShowDialog(Me)

                        If dlg.DialogOk Then
                            lfrom = dlg.Level
                            lto = dlg.Level
                        End If

                        dlg.Close()
                        dlg.Dispose()
                        dlg = Nothing

                        ' Leaving here happens before BeginUpdate, so no update block is left
                        ' open.
                        If lto Is Nothing Then Exit Sub

                        Dim cp As New CPMember(CType(tsmItem.Tag, Member), True, True)
                        Dim cpbase As New CPMember(CType(tsmItem.Tag, Member), True, True)
                        cpbase.CPMemberOption = CPMember.CPOption.Parallel_Create_Base_Member_Selected
                        cp.CPMemberOption = CPMember.CPOption.Parallel_Create_Compute_Member
                        ' Builds the parallel member from the source seen as IHierarchy, using the
                        ' chosen level's unique name and caption. It is cpbase, carrying the
                        ' Parallel_Create_Base_Member_Selected option, that gets attached as the
                        ' base element below.
                        cp = CPMember.CreateCPParallelMember(CType(CType(tsmItem.Tag, Member), IHierarchy), lto.UniqueName, lto.Caption)

                        ' Looks for a list item tagged with exactly a Member whose ObjectID
                        ' matches the source. The loop variable is declared outside the loop, so
                        ' after Exit For it still holds the matching item.
                        For Each itemSelect In ListViewControl.Items
                            If itemSelect.Tag Is Nothing OrElse itemSelect.Tag.GetType IsNot GetType(Member) Then
                                Continue For
                            End If
                            If CType(itemSelect.Tag, Member).ObjectID.Equals(CType(tsmItem.Tag, Member).ObjectID) Then
                                hasAlreadyParallel = True
                                Exit For
                            End If
                        Next

                        ' Captured before AddListItem overwrites itemSelect with the new item; it
                        ' is used only when a match was found.
                        Dim itemPrevious As ListViewItem = itemSelect

                        ' BeginUpdate is inside the Try, but EndUpdate is after End Select, so it
                        ' runs on every path, including after an exception the Catch reports.
                        ListViewControl.BeginUpdate()
                        cp.MCPBaseElement = cpbase
                        ' Uses image index 53 when the member's hierarchy belongs to the measures
                        ' dimension and 34 otherwise; FromStartMenuClicked uses 54 and 35 for the
                        ' same split.
                        If cp.Heirarchy.DimensionType = DimensionTypeEnum.Measures Then
                            itemSelect = AddListItem(cp.Caption, cp, 53)
                        Else
                            itemSelect = AddListItem(cp.Caption, cp, 34)
                        End If

                        If hasAlreadyParallel AndAlso itemPrevious IsNot Nothing Then
                            ' BlocCheckedChange is True only around the programmatic uncheck of
                            ' the existing item and the clearing of the source's IsIncluded, and
                            ' is reset right after.
                            Me.BlocCheckedChange = True
                            itemPrevious.Checked = False
                            CType(tsmItem.Tag, Member).IsIncluded = False
                            Me.BlocCheckedChange = False
                        End If

                        'raise the event 
                        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemsChanged, Nothing)

                    Catch ex As Exception
                        ' An exception in this branch is shown in a message box, and the handler
                        ' then continues to the selection and EndUpdate steps after the Select.
                        MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try

                ' Follows the same flow for a source that is itself a CPMember. The Tag serves as
                ' both dialog source and base element, and the duplicate search compares against
                ' items tagged with exactly a CPMember.
                Case tsmItem.Tag.GetType Is GetType(CPMember)
                    Try
                        Dim cpbase As CPMember
                        Dim mparent As CPMember
                        cpbase = CType(tsmItem.Tag, CPMember)

                        mparent = CType(tsmItem.Tag, CPMember)

                        Dim msg As String = ""

                        If mparent Is Nothing Then
                            Exit Sub
                        End If

                        'get the list of available levels  
                        Dim hierarchy As Heirarchy = mparent.Heirarchy
                        Dim srcDim As Dimension = hierarchy.Dimension
                        Dim dlg As New DialogSelectDimensionLevel(Cube)
                        dlg.ImageList16 = Me.ImageList16
                        dlg.ImageList16Olap = Me.ImageList16Olap
                        dlg.InitialiseControlState1(srcDim.UniqueName, hierarchy.UniqueName)
                        dlg.ShowDialog(Me)

                        If dlg.DialogOk Then
                            lfrom = dlg.Level
                            lto = dlg.Level
                        End If

                        dlg.Close()
                        dlg.Dispose()
                        dlg = Nothing

                        If lto Is Nothing Then Exit Sub

                        Dim cp As CPMember
                        cp = CPMember.CreateCPParallelMember(CType(CType(tsmItem.Tag, CPMember), IHierarchy), lto.UniqueName, lto.Caption)

                        itemSelect = Nothing

                        For Each itemSelect In ListViewControl.Items
                            If itemSelect.Tag Is Nothing OrElse itemSelect.Tag.GetType IsNot GetType(CPMember) _
                             Then Continue For
                            If CType(itemSelect.Tag, CPMember).ObjectID.Equals(cpbase.ObjectID) Then
                                hasAlreadyParallel = True
                                Exit For
                            End If
                        Next

                        Dim itemPrevious As ListViewItem = itemSelect

                        ListViewControl.BeginUpdate()

                        cp.MCPBaseElement = cpbase
                        If cp.Heirarchy.DimensionType = DimensionTypeEnum.Measures Then
                            itemSelect = AddListItem(cp.Caption, cp, 53)
                        Else
                            itemSelect = AddListItem(cp.Caption, cp, 34)
                        End If

                        If hasAlreadyParallel AndAlso itemPrevious IsNot Nothing Then
                            Me.BlocCheckedChange = True
                            itemPrevious.Checked = False
                            CType(tsmItem.Tag, CPMember).IsIncluded = False
                            Me.BlocCheckedChange = False
                        End If

                        'raise the event 
                        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemsChanged, Nothing)

                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
            End Select

            ' Selects the item held in itemSelect, normally the one just returned by AddListItem;
            ' it is Nothing when the Tag matched neither type.
            If itemSelect IsNot Nothing Then ListViewControl_Selection(itemSelect.Index)

            ListViewControl.EndUpdate()

        End Sub

        ''' <summary>
        ''' Adds a range running from the start of the clicked item's level up to the clicked item,
        ''' without asking the user anything. For a Member the range is built directly as a
        ''' RangeMember; for a CPMember it is built through CPMember.CreateCPRangeMemberFromStart.
        ''' Exceptions in either branch are discarded without a message.
        ''' </summary>
        Private Sub FromStartMenuClicked(ByVal sender As Object, ByVal e As EventArgs)

            If sender Is Nothing Then Exit Sub
            If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

            Dim tsmItem As ToolStripMenuItem
            tsmItem = CType(sender, ToolStripMenuItem)

            If tsmItem Is Nothing Then Exit Sub
            If tsmItem.Tag Is Nothing Then Exit Sub

            Dim strMessage As String

            If ListViewControl.SelectedItems.Count > 0 Then
                If ListViewControl.SelectedItems.Count > 1 Then
                    strMessage = ""
                End If
            End If

            Dim item As ListViewItem = Nothing
            Dim doneSelect As Boolean = True
            Dim hasAlreadyParallel As Boolean = False


            Select Case doneSelect

                Case tsmItem.Tag.GetType Is GetType(Member)
                    Try
                        Dim mparent As Member
                        mparent = CType(tsmItem.Tag, Member)

                        Dim hierarchy As Member = mparent
                        If hierarchy Is Nothing Then Exit Try
                        ' The range start is a placeholder Member on the clicked member's Level,
                        ' with UniqueName "null" and caption ">>>". The range end is the clicked
                        ' member itself.
                        Dim rg As New RangeMember(New Member(hierarchy.Level) With {.UniqueName = "null", .Caption = ">>>", .MemberCaption = ">>>"}, hierarchy)
                        ' When the range is not valid, nothing is added and no update block is
                        ' opened, but ItemsChanged is still raised after this If.
                        If rg.IsValid Then
                            ListViewControl.BeginUpdate()

                            For Each item In ListViewControl.Items
                                If item.Tag Is Nothing OrElse item.Tag.GetType IsNot GetType(Member) _
                                 Then Continue For
                                If CType(item.Tag, Member).ObjectID.Equals(CType(tsmItem.Tag, Member).ObjectID) Then
                                    hasAlreadyParallel = True
                                    Exit For
                                End If
                            Next

                            ' The existing item is unchecked here before the new one is added, so
                            ' item still points at the match found by the loop.
                            If hasAlreadyParallel AndAlso item IsNot Nothing Then
                                Me.BlocCheckedChange = True
                                item.Checked = False
                                CType(tsmItem.Tag, Member).IsIncluded = False
                                Me.BlocCheckedChange = False
                            End If
                            If rg.Heirarchy.DimensionType = DimensionTypeEnum.Measures Then
                                item = AddListItem(rg.Caption, rg, 54)
                            Else
                                item = AddListItem(rg.Caption, rg, 35)
                            End If
                            item.Text = rg.Caption
                            item.Tag = rg

                            'raise the event
                            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemsChanged, Nothing)

                            ' Exit Select skips the second ItemsChanged raise below, so a valid
                            ' range raises the event once. item.Index is still passed to
                            ' ListViewControl_Selection after the Select.
                            ListViewSelectItem()
                            Exit Select
                        End If

                        'raise the event
                        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemsChanged, Nothing)

                    Catch ex As Exception

                    End Try

                Case tsmItem.Tag.GetType Is GetType(CPMember)
                    Try
                        'from start
                        Dim cpbase As CPMember = CType(tsmItem.Tag, CPMember)

                        Dim cp As CPMember
                        ' Builds the from-start range from the source CPMember seen as IHierarchy;
                        ' unlike the Member branch, there is no validity check before it is added.
                        cp = CPMember.CreateCPRangeMemberFromStart(CType(cpbase, IHierarchy))
                        ListViewControl.BeginUpdate()

                        cp.MCPBaseElement = cpbase

                        For Each item In ListViewControl.Items
                            If item.Tag Is Nothing OrElse item.Tag.GetType IsNot GetType(CPMember) Then
                                Continue For
                            End If
                            If CType(item.Tag, CPMember).ObjectID.Equals(cpbase.ObjectID) Then
                                hasAlreadyParallel = True
                                Exit For
                            End If
                        Next

                        If hasAlreadyParallel AndAlso item IsNot Nothing Then
                            Me.BlocCheckedChange = True
                            item.Checked = False
                            CType(tsmItem.Tag, CPMember).IsIncluded = False
                            Me.BlocCheckedChange = False
                        End If

                        If cp.Heirarchy.DimensionType = DimensionTypeEnum.Measures Then
                            item = AddListItem(cp.Caption, cp, 54)
                        Else
                            item = AddListItem(cp.Caption, cp, 35)
                        End If

                        'raise the event
                        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemsChanged, Nothing)

                    Catch ex As Exception

                    End Try

            End Select

            ' Selects the item added by whichever branch ran. item stays Nothing when the Tag
            ' matched neither type or the Member branch added no range.
            If item IsNot Nothing Then ListViewControl_Selection(item.Index)

            ' Reached on every path out of the Select, closing the update block opened by the
            ' branch that added an item.
            ListViewControl.EndUpdate()

        End Sub
    End Class
End Namespace
