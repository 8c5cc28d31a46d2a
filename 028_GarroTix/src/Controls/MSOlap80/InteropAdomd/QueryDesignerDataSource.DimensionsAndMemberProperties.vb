' Derives dimension and hierarchy unique names from the designer's list view items, and prunes
' member-property measures from that list against a parsed set of member properties. GetDimensions
' walks ListViewControl.Items twice: once to size two parallel arrays, then once to fill them.
' Each item gets one slot, except named sets and out-of-cube tuples, which take one slot per
' hierarchy. ArrangeMemberProperties and RemoveMemberProperties both collect clones of the items
' to keep, clear the list, and re-add the clones through AddListItem between BeginUpdate and
' EndUpdate. IsMeasureItemPresent applies the name test used by ArrangeMemberProperties to a
' single parsed property.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports AdomdServer = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits AdomdControlBase.BaseToolBarListView

#Region "Methods"
    ''' <summary>
    ''' Fills the two ByRef arrays in lockstep, so index i of MyDimensions and of MyHierarchies
    ''' describes the same position. Any exception, including one from an item whose Tag is Nothing,
    ''' is swallowed by the outer Catch. The arrays are then left either as passed in or partly
    ''' filled.
    ''' </summary>
    Friend Sub GetDimensions(ByRef MyDimensions() As String, ByRef MyHierarchies() As String)
        Try
            ' Li is the position within a tuple's TupleDimensionsStrings; it is reused later as
            ' the index of the normalisation loops.
            Dim Li As Integer = 0
            ' Li1 is the write position. It starts at -1 because every item pre-increments it
            ' before writing.
            Dim Li1 As Integer = -1
            Dim MyListViewItem As System.Windows.Forms.ListViewItem
            Dim MyCPMember As AdomdServer.CPMember
            Dim MySetMember As AdomdServer.NamedSet
            Dim MyHeirarchy As AdomdServer.Heirarchy

            ' MyLI counts the slots needed beyond one per item.
            Dim MyLI As Integer = 0

            ' The first pass counts only items that expand into several slots. Each adds its
            ' hierarchy count minus one, because the item's own slot already covers one hierarchy.
            Dim r As Boolean = ListViewControl.Items.Count > 0
            If r Then
                For Each MyListViewItem In ListViewControl.Items
                    Select Case True
                        ' Example: a named set over 3 hierarchies adds 2 to MyLI; a named set with
                        ' no hierarchies adds nothing and keeps its single slot.
                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.NamedSet) AndAlso DirectCast(MyListViewItem.Tag, AdomdServer.NamedSet).Heirarchies.Count > 0
                            MyLI += DirectCast(
                                        MyListViewItem.Tag,
                                        AdomdServer.NamedSet).Heirarchies.Count - 1
                        ' Only tuples not in the cube expand; every other CPMember option keeps a
                        ' single slot, matching the second pass.
                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.CPMember) AndAlso DirectCast(MyListViewItem.Tag, AdomdServer.CPMember).CPMemberOption = AdomdServer.CPMember.CPOption.IsTupleByNameNotInCube AndAlso DirectCast(MyListViewItem.Tag, AdomdServer.CPMember).TupleHierarchiesStrings.Count > 0
                            MyLI += DirectCast(MyListViewItem.Tag, AdomdServer.CPMember).TupleHierarchiesStrings.Count - 1
                    End Select
                Next
            End If

            r = ListViewControl.Items.Count > 0
            If r Then
                ' The upper bound is item count minus one plus the extra slots. Example: items
                ' Hierarchy, NamedSet over 2 hierarchies and Level give MyLI = 1, so indices 0 to
                ' 3.
                ReDim MyDimensions(ListViewControl.Items.Count - 1 + MyLI)
                ReDim MyHierarchies(ListViewControl.Items.Count - 1 + MyLI)
                For Each MyListViewItem In ListViewControl.Items
                    Li1 += 1
                    ' Each slot starts empty, so an item type that writes no names still leaves ""
                    ' at its position.
                    MyDimensions(Li1) = String.Empty
                    MyHierarchies(Li1) = String.Empty

                    Select Case True
                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.Heirarchy)
                            MyDimensions(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.Heirarchy).DimensionUniqueName
                            MyHierarchies(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.Heirarchy).UniqueName

                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.Level)
                            MyDimensions(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.Level).DimensionUniqueName
                            MyHierarchies(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.Level).HierarchyUniqueName

                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.Member)
                            MyDimensions(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.Member).Level.DimensionUniqueName
                            MyHierarchies(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.Member).Level.HierarchyUniqueName

                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.CPMember)
                            MyCPMember = DirectCast(MyListViewItem.Tag, AdomdServer.CPMember)

                            Select Case MyCPMember.CPMemberOption
                                Case AdomdServer.CPMember.CPOption.IsTupleByNameNotInCube
                                    r = MyCPMember.TupleHierarchiesStrings.Count > 0
                                    If r Then
                                        Li = 0
                                        ' Steps back one so the loop's pre-increment writes the
                                        ' first hierarchy into this item's own slot, and the loop
                                        ' ends with Li1 on the tuple's last slot. Example: a tuple
                                        ' at slot 1 with two hierarchies writes slots 1 and 2, and
                                        ' the next item lands on 3.
                                        Li1 -= 1
                                        Try
                                            For Each sHeirarchyUniqueName As String In MyCPMember.TupleHierarchiesStrings
                                                Li1 += 1
                                                ' Uses the dimension at the same position in
                                                ' TupleDimensionsStrings when one exists; otherwise
                                                ' the dimension is looked up from the hierarchy name
                                                ' through Cube.
                                                If MyCPMember.TupleDimensionsStrings.Count > Li Then
                                                    MyDimensions(Li1) = MyCPMember.TupleDimensionsStrings(Li)
                                                Else
                                                    MyDimensions(Li1) = Cube.GetDimensionFromString(sHeirarchyUniqueName).UniqueName
                                                End If
                                                MyHierarchies(Li1) = sHeirarchyUniqueName

                                                Li += 1
                                            Next
                                        Catch ex As Exception
                                            ' A failure inside one tuple is shown in a message box
                                            ' and does not stop the loop over the remaining list
                                            ' items.
                                            MessageBox.Show("Allow RCF control - Tuple" & vbNewLine & vbNewLine &
                                                ex.Message,
                                                "CubePlayer",
                                                MessageBoxButtons.OK,
                                                MessageBoxIcon.Error)
                                        End Try
                                    End If

                                Case Else
                                    ' Every other CPMember option takes its names from the level
                                    ' of its parent member.
                                    MyDimensions(Li1) = MyCPMember.Parent.Level.DimensionUniqueName
                                    MyHierarchies(Li1) = MyCPMember.Parent.Level.HierarchyUniqueName
                            End Select

                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.CPLevel)
                            MyDimensions(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.CPLevel).Level.DimensionUniqueName
                            MyHierarchies(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.CPLevel).Level.HierarchyUniqueName

                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.RangeMember)
                            MyDimensions(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.RangeMember).Level.DimensionUniqueName
                            MyHierarchies(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.RangeMember).Level.HierarchyUniqueName

                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.TimeMember)
                            MyDimensions(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.TimeMember).Level.DimensionUniqueName
                            MyHierarchies(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.TimeMember).Level.HierarchyUniqueName

                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.LocalCalculatedMember)
                            MyDimensions(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.LocalCalculatedMember).Level.DimensionUniqueName
                            MyHierarchies(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.LocalCalculatedMember).Level.HierarchyUniqueName

                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.LocalCalculatedSet)
                            ' A LocalCalculatedSet reads its names through its Heirarchy object
                            ' rather than through a Level.
                            MyDimensions(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.LocalCalculatedSet).Heirarchy.Dimension.UniqueName
                            MyHierarchies(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.LocalCalculatedSet).Heirarchy.UniqueName

                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.Measure)
                            MyDimensions(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.Measure).Level.DimensionUniqueName
                            MyHierarchies(Li1) = DirectCast(MyListViewItem.Tag, AdomdServer.Measure).Level.HierarchyUniqueName

                        Case MyListViewItem.Tag.GetType Is GetType(Solutions.DesignerInnerQuery)
                            ' Inner queries hold a slot with empty names, so later positions stay
                            ' aligned with the list.
                            MyDimensions(Li1) = ""
                            MyHierarchies(Li1) = ""

                        Case MyListViewItem.Tag.GetType Is GetType(AdomdServer.NamedSet)
                            MySetMember = DirectCast(MyListViewItem.Tag, AdomdServer.NamedSet)

                            If MySetMember.Heirarchies.Count > 0 Then
                                ' Same step-back as for tuples: the named set's hierarchies fill
                                ' its own slot plus the extra slots counted in the first pass.
                                Li1 -= 1
                                For Each MyHeirarchy In MySetMember.Heirarchies
                                    Li1 += 1
                                    MyDimensions(Li1) = MyHeirarchy.Dimension.UniqueName
                                    MyHierarchies(Li1) = MyHeirarchy.UniqueName
                                Next
                            End If

                        Case Else
                            ' An unlisted tag type exits the method at once. Later slots keep
                            ' their ReDim value of Nothing, and the normalisation below is not
                            ' reached.
                            Return

                    End Select
                Next
            Else
                ' An empty list hands back Nothing for both arrays, not empty arrays.
                MyDimensions = Nothing
                MyHierarchies = Nothing

            End If

            ' Replaces any slot still Nothing with "", so callers can read every entry as a
            ' string. ReDim arrays have a lower bound of 0.
            If MyDimensions IsNot Nothing AndAlso MyDimensions.Length > 0 Then
                Dim LB As Integer = MyDimensions.GetLowerBound(0)
                Dim UB As Integer = MyDimensions.GetUpperBound(0)
                For Li = LB To UB
                    If MyDimensions(Li) Is Nothing Then
                        MyDimensions(Li) = ""
                    End If
                Next
            End If

            If MyHierarchies IsNot Nothing AndAlso MyHierarchies.Length > 0 Then
                Dim LB As Integer = MyHierarchies.GetLowerBound(0)
                Dim UB As Integer = MyHierarchies.GetUpperBound(0)
                For Li = LB To UB
                    If MyHierarchies(Li) Is Nothing Then
                        MyHierarchies(Li) = ""
                    End If
                Next
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps only those member-property measures that some parsed property names. A Nothing or
    ''' empty property collection instead removes every member-property measure through
    ''' RemoveMemberProperties. Exceptions inside the Try are swallowed.
    ''' </summary>
    Friend Sub ArrangeMemberProperties(
        ByRef MyParserMemberProperties As Parser.ParserMemberProperties)
        Dim MyListViewItem As System.Windows.Forms.ListViewItem
        Dim MyListViewItems() As Object = Nothing

        If ListViewControl.Items.Count = 0 Then
            Exit Sub

        End If

        If MyParserMemberProperties Is Nothing Then
            RemoveMemberProperties()

        ElseIf MyParserMemberProperties.Count() <= 0 Then
            RemoveMemberProperties()

        Else

            Try
                If ListViewControl.Items.Count > 0 Then
                    Dim MyMeasure, MyMeasure1 As AdomdServer.Measure
                    Dim testLi As Integer
                    Dim bFound As Boolean = False
                    Dim MyParserMemberProperty As Parser.ParserMemberProperty

                    ' Quick scan: if no member-property measure is in the list, there is nothing
                    ' to prune and the list is left untouched.
                    For Each MyListViewItem In ListViewControl.Items
                        If Not MyListViewItem.Tag Is Nothing AndAlso MyListViewItem.Tag.GetType Is GetType(AdomdServer.Measure) Then
                            MyMeasure = DirectCast(MyListViewItem.Tag, AdomdServer.Measure)
                            If MyMeasure.IsMemberProperty Then
                                bFound = True
                                Exit For
                            End If
                        End If
                    Next
                    If Not bFound Then
                        Exit Sub
                    End If

                    ' The second pass collects clones of the items to keep: ordinary measures,
                    ' member-property measures that match a parsed property, and every
                    ' CPMeasureGroup item. Items with any other Tag, or none, are not collected
                    ' and vanish if the list is rebuilt.
                    For Each MyListViewItem In ListViewControl.Items
                        Select Case True
                            Case Not MyListViewItem.Tag Is Nothing AndAlso MyListViewItem.Tag.GetType Is GetType(AdomdServer.Measure)
                                MyMeasure = DirectCast(MyListViewItem.Tag, AdomdServer.Measure)
                                ' Here bFound means "drop". A member-property measure starts
                                ' marked and is cleared on a match; an ordinary measure stays
                                ' False and is kept.
                                bFound = False
                                If MyMeasure.IsMemberProperty Then
                                    bFound = True
                                    For Each MyParserMemberProperty In MyParserMemberProperties
                                        ' Name must equal the property name plus " (MP)" exactly,
                                        ' while UniqueName is compared ignoring case. Example:
                                        ' property Color matches a measure named "Color (MP)"
                                        ' whose unique name is measuresHUn followed by ".[Color
                                        ' (MP)]" in any casing.
                                        If If(
                                        MyMeasure.Name.Equals(MyParserMemberProperty.Name & " (MP)") AndAlso
                                        MyMeasure.UniqueName.ToUpper.Equals((measuresHUn & ".[" & MyParserMemberProperty.Name & " (MP)]").ToUpper),
                                        True,
                                        False) Then
                                            bFound = False
                                            Exit For
                                        End If
                                    Next
                                End If

                                If Not bFound Then
                                    If MyListViewItems Is Nothing Then
                                        ' The keep array grows by one slot per collected item.
                                        ' ListViewItem.Clone returns Object, hence the Object
                                        ' array and the casts when re-adding.
                                        ReDim MyListViewItems(0)

                                    Else
                                        ReDim Preserve MyListViewItems(MyListViewItems.GetUpperBound(0) + 1)

                                    End If

                                    MyListViewItems(MyListViewItems.GetUpperBound(0)) = MyListViewItem.Clone()
                                End If

                            Case Not MyListViewItem.Tag Is Nothing AndAlso MyListViewItem.Tag.GetType Is GetType(AdomdServer.CPMeasureGroup)
                                If MyListViewItems Is Nothing Then
                                    ReDim MyListViewItems(0)

                                Else
                                    ReDim Preserve MyListViewItems(MyListViewItems.GetUpperBound(0) + 1)

                                End If

                                MyListViewItems(MyListViewItems.GetUpperBound(0)) = MyListViewItem.Clone()

                        End Select
                    Next

                    ' Nothing collected empties the list. An equal count means every item
                    ' was kept, so the rebuild is skipped.
                    If MyListViewItems Is Nothing OrElse MyListViewItems.Length <= 0 Then
                        ListViewControl.BeginUpdate()
                        ListViewControl.Items.Clear()
                        ListViewControl.EndUpdate()

                    ElseIf MyListViewItems.Length = ListViewControl.Items.Count Then
                    Else

                        ' Rebuild: clears the list and re-adds each clone with its own Tag through
                        ' AddListItem. Bracketing this in BeginUpdate and EndUpdate lets the
                        ' control redraw once.
                        ListViewControl.BeginUpdate()
                        ListViewControl.Items.Clear()

                        For testLi = MyListViewItems.GetLowerBound(0) To MyListViewItems.GetUpperBound(0)
                            AddListItem(DirectCast(MyListViewItems(testLi), System.Windows.Forms.ListViewItem), DirectCast(MyListViewItems(testLi), System.Windows.Forms.ListViewItem).Tag)
                        Next

                        ListViewControl.EndUpdate()

                    End If
                End If

            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Drops every measure flagged IsMemberProperty and keeps other measures and CPMeasureGroup
    ''' items. Unlike ArrangeMemberProperties, it rebuilds whenever a member-property measure
    ''' exists, without comparing counts. Exceptions are swallowed.
    ''' </summary>
    Private Sub RemoveMemberProperties()
        Dim MyListViewItem As System.Windows.Forms.ListViewItem
        Dim MyListViewItems() As Object = Nothing

        If ListViewControl.Items.Count <= 0 Then
            Exit Sub
        End If

        Try
            If ListViewControl.Items.Count > 0 Then
                Dim MyMeasure, MyMeasure1 As AdomdServer.Measure
                Dim testLi As Integer
                Dim bFound As Boolean = False

                For Each MyListViewItem In ListViewControl.Items
                    ' Same early-out as ArrangeMemberProperties: with no member-property measure,
                    ' the list is not touched.
                    If Not MyListViewItem.Tag Is Nothing AndAlso MyListViewItem.Tag.GetType Is GetType(AdomdServer.Measure) Then
                        MyMeasure = DirectCast(MyListViewItem.Tag, AdomdServer.Measure)
                        If MyMeasure.IsMemberProperty Then
                            bFound = True
                            Exit For
                        End If
                    End If
                Next
                If Not bFound Then
                    Exit Sub
                End If

                ' Only Measure and CPMeasureGroup items can be collected; items with other tags or
                ' no tag are removed by the rebuild.
                For Each MyListViewItem In ListViewControl.Items
                    Select Case True
                        Case Not MyListViewItem.Tag Is Nothing AndAlso MyListViewItem.Tag.GetType Is GetType(AdomdServer.Measure)
                            MyMeasure1 = DirectCast(MyListViewItem.Tag, AdomdServer.Measure)
                            If Not MyMeasure1.IsMemberProperty Then
                                If MyListViewItems Is Nothing Then
                                    ReDim MyListViewItems(0)

                                Else
                                    ReDim Preserve MyListViewItems(MyListViewItems.GetUpperBound(0) + 1)

                                End If

                                MyListViewItems(MyListViewItems.GetUpperBound(0)) = MyListViewItem.Clone()

                            End If

                        Case Not MyListViewItem.Tag Is Nothing AndAlso MyListViewItem.Tag.GetType Is GetType(AdomdServer.CPMeasureGroup)
                            If MyListViewItems Is Nothing Then
                                ReDim MyListViewItems(0)

                            Else
                                ReDim Preserve MyListViewItems(MyListViewItems.GetUpperBound(0) + 1)

                            End If

                            MyListViewItems(MyListViewItems.GetUpperBound(0)) = MyListViewItem.Clone()

                    End Select
                Next

                ' If nothing was kept, the list is emptied and the method returns before the
                ' rebuild.
                If MyListViewItems Is Nothing OrElse MyListViewItems.Length <= 0 Then
                    ListViewControl.BeginUpdate()
                    ListViewControl.Items.Clear()
                    ListViewControl.EndUpdate()
                    Exit Sub
                End If

                ' This guard always passes here, since the empty case returned above.
                If Not MyListViewItems Is Nothing AndAlso MyListViewItems.Length > 0 Then
                    ListViewControl.BeginUpdate()
                    ListViewControl.Items.Clear()

                    For testLi = MyListViewItems.GetLowerBound(0) To MyListViewItems.GetUpperBound(0)
                        AddListItem(DirectCast(MyListViewItems(testLi), System.Windows.Forms.ListViewItem), DirectCast(MyListViewItems(testLi), System.Windows.Forms.ListViewItem).Tag)
                    Next

                    ListViewControl.EndUpdate()
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the list holds a member-property measure for the given parsed property,
    ''' using the Name and UniqueName rule of ArrangeMemberProperties. Items with no Tag or a
    ''' non-Measure Tag are skipped. The argument is only read despite ByRef, and with no Try here
    ''' any exception reaches the caller.
    ''' </summary>
    Friend Function IsMeasureItemPresent(
        ByRef MyParserMemberProperty As Parser.ParserMemberProperty) As Boolean
        Dim MyListViewItem As System.Windows.Forms.ListViewItem
        Dim MyMeasure As AdomdServer.Measure

        If ListViewControl.Items.Count <= 0 Then
            Return False
        End If

        If ListViewControl.Items.Count > 0 Then
            For Each MyListViewItem In ListViewControl.Items
                If Not MyListViewItem.Tag Is Nothing AndAlso MyListViewItem.Tag.GetType Is GetType(AdomdServer.Measure) Then
                    MyMeasure = DirectCast(MyListViewItem.Tag, AdomdServer.Measure)
                    ' Unlike ArrangeMemberProperties, IsMemberProperty is part of this test, so an
                    ' ordinary measure with a matching name does not count.
                    If If(
                        MyMeasure.Name.Equals(MyParserMemberProperty.Name & " (MP)") AndAlso
                        MyMeasure.UniqueName.ToUpper.Equals((measuresHUn & ".[" & MyParserMemberProperty.Name & " (MP)]").ToUpper) AndAlso
                        MyMeasure.IsMemberProperty,
                        True,
                        False) Then
                        Return True
                    End If
                End If
            Next
        End If

        Return False
    End Function

#End Region
End Class
End Namespace
