' Reorders rows of a WinForms ListView for move-up and move-down commands, treating rows whose Tag
' is an IHierarchy as groups keyed by the hierarchy's UniqueName. ListItemMoveUpDown acts on the
' current single selection. ListItemMoveUpDown_External first selects a row by a name taken from a
' "||"-delimited string and then runs the same steps. Both compute a target index, remove the row
' being moved and insert its clone there, and both carry out a downward move by moving the
' following row upward.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Connectors.MSOlap80.AdomdInterop.QueryDesigner
Friend Module Tools
#Region "Members"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Moves the single selected item one step and keeps items that share a hierarchy UniqueName
    ''' together. Returns False and changes nothing unless exactly one item is selected and there
    ''' is an item to move past.
    ''' </summary>
    Public Function ListItemMoveUpDown(ByVal lst As System.Windows.Forms.ListView, ByVal MoveUp As Boolean) As Boolean
        Dim newLstItem As System.Windows.Forms.ListViewItem = Nothing
        If lst.SelectedItems.Count = 1 Then
            ' The clone is what gets inserted later; the original row is removed from the list.
            Dim selectedItem = lst.SelectedItems(0).Clone
            Dim selectedItemIndex = lst.SelectedItems(0).Index
            Dim NodeHirarchyName As String
            NodeHirarchyName = ""
            Dim Heirarchy As CPHeirarchy = Nothing
            Dim NodeIsChild As Boolean
            NodeIsChild = False
            Dim NewIndex As Integer = 0
            Dim CuurentLevel As Integer = 0
            Try
                ' Only IHierarchy-tagged rows get group-aware moves; any other Tag takes the
                ' one-step Else branch. A neighbour with a missing or different Tag makes the cast
                ' or member access throw, ending in the Catch.
                If TypeOf lst.SelectedItems(0).Tag Is IHierarchy Then
                    Dim linHeirachy = DirectCast(lst.SelectedItems(0).Tag, IHierarchy)
                    ' Runs at most twice: a downward request rewrites the state and loops once
                    ' more as an upward move, and the upward branch always exits.
                    Do While True
                        If MoveUp Then
                            ' Same hierarchy as the row above, so this is a plain swap with that
                            ' neighbour.
                            If linHeirachy.Heirarchy.UniqueName = DirectCast(lst.Items(selectedItemIndex - 1).Tag, IHierarchy).Heirarchy.UniqueName Then
                                NewIndex = selectedItemIndex - 1
                            Else
                                ' Different hierarchy: the row jumps above the whole contiguous
                                ' run of rows that share the neighbour's UniqueName, not just one
                                ' row.
                                NodeHirarchyName = DirectCast(lst.Items(selectedItemIndex - 1).Tag, IHierarchy).Heirarchy.UniqueName
                                Dim GInt As Integer
                                If selectedItemIndex - 2 < 0 Then
                                    GInt = 0
                                Else
                                    GInt = selectedItemIndex - 2
                                End If
                                ' Scans upward from two rows above; the first row with another
                                ' name stops it, and NewIndex+1 is the top of the run. For A,B,B,C
                                ' with C at 3, index 0 is A, so NewIndex is 1 and the result is
                                ' A,C,B,B. If the run reaches row 0, the loop ends at -1, which
                                ' the clamp turns into 0.
                                For NewIndex = GInt To 0 Step -1
                                    If NodeHirarchyName <> DirectCast(lst.Items(NewIndex).Tag, IHierarchy).Heirarchy.UniqueName Then
                                        NewIndex += 1
                                        Exit For
                                    End If
                                Next
                            End If
                            Exit Do

                        Else
                            ' Moving down: the row below becomes the moved row and goes up past
                            ' the selected row, or past the whole run of its hierarchy. For A,B,C
                            ' with B selected, C goes from 2 to 1, giving A,C,B. NodeIsChild
                            ' records that the moved row is not the user's selection.
                            selectedItem = lst.Items(lst.SelectedItems(0).Index + 1).Clone
                            selectedItemIndex = lst.SelectedItems(0).Index + 1
                            MoveUp = True
                            NodeIsChild = True
                            linHeirachy = DirectCast(lst.Items(lst.SelectedItems(0).Index + 1).Tag, IHierarchy)
                        End If
                    Loop
                    If NewIndex < 0 Then NewIndex = 0
                Else
                    If MoveUp Then
                        NewIndex = selectedItemIndex - 1
                    Else
                        ' Index taken before removal: for X,Y,Z with X selected, NewIndex is 1;
                        ' removing X gives Y,Z, and inserting at 1 gives Y,X,Z.
                        NewIndex = selectedItemIndex + 1
                    End If
                End If
            Catch ex As Exception
                ' With no item to move past (Items(-1) at the first row, or past the last), nothing
                ' moves.
                Return False
            End Try
            ' For upward moves NewIndex is below selectedItemIndex, so removing first does not
            ' shift it.
            lst.Items.Remove(lst.Items.Item(selectedItemIndex))

            If MoveUp Then
                newLstItem = lst.Items.Insert(NewIndex, CType(selectedItem, System.Windows.Forms.ListViewItem))
            Else
                newLstItem = lst.Items.Insert(NewIndex, CType(selectedItem, System.Windows.Forms.ListViewItem))
            End If
            ' When the row below was moved, the user's row never left the list and keeps its
            ' selection, so only a moved selected row needs the clone selected.
            If Not NodeIsChild Then
                newLstItem.Selected = True
                newLstItem.Focused = True
                lst.EnsureVisible(newLstItem.Index)
            End If
            Return True
        End If
        Return False
    End Function
    Public Function ListItemMoveUpDown_External(ByVal lst As System.Windows.Forms.ListView, ByVal MoveUp As Boolean, ByVal Hun As String) As Boolean
        Dim ADS As Integer = 0
        Dim God As String = ""
        Dim linHeirachy As IHierarchy
        Dim newLstItem As System.Windows.Forms.ListViewItem = Nothing
        ' Hun is an index followed by names: "1||X||Y" splits into 1, X and Y, so the row whose
        ' hierarchy UniqueName is Y is sought. CInt runs outside the Try, so a non-numeric first
        ' part throws to the caller.
        Dim lol As String() = Split(Hun, "||")
        God = lol(0)
        ADS = CInt(God)

        ' The first matching row becomes the sole selection; if no row matches, the existing
        ' selection is used as is.
        For L = 0 To lst.Items.Count - 1
            If TypeOf lst.Items(L).Tag Is IHierarchy Then
                linHeirachy = DirectCast(lst.Items(L).Tag, IHierarchy)
                If linHeirachy.Heirarchy.UniqueName = lol(ADS + 1) Then
                    lst.SelectedItems.Clear()
                    lst.Items(L).Selected = True
                    Exit For
                End If
            End If
        Next

        ' From here the steps match ListItemMoveUpDown, including turning a downward move into an
        ' upward move of the row below.
        If lst.SelectedItems.Count = 1 Then
            Dim selectedItem = lst.SelectedItems(0).Clone
            Dim selectedItemIndex = lst.SelectedItems(0).Index
            Dim NodeHirarchyName As String
            NodeHirarchyName = ""
            Dim Heirarchy As CPHeirarchy = Nothing
            Dim NodeIsChild As Boolean
            NodeIsChild = False
            Dim NewIndex As Integer = 0
            Dim CuurentLevel As Integer = 0
            Try
                If TypeOf lst.SelectedItems(0).Tag Is IHierarchy Then
                    linHeirachy = DirectCast(lst.SelectedItems(0).Tag, IHierarchy)
                    Do While True
                        If MoveUp Then
                            If linHeirachy.Heirarchy.UniqueName = DirectCast(lst.Items(selectedItemIndex - 1).Tag, IHierarchy).Heirarchy.UniqueName Then
                                NewIndex = selectedItemIndex - 1
                            Else
                                NodeHirarchyName = DirectCast(lst.Items(selectedItemIndex - 1).Tag, IHierarchy).Heirarchy.UniqueName
                                Dim GInt As Integer
                                If selectedItemIndex - 2 < 0 Then
                                    GInt = 0
                                Else
                                    GInt = selectedItemIndex - 2
                                End If
                                For NewIndex = GInt To 0 Step -1
                                    If NodeHirarchyName <> DirectCast(lst.Items(NewIndex).Tag, IHierarchy).Heirarchy.UniqueName Then
                                        NewIndex += 1
                                        Exit For
                                    End If
                                Next
                            End If
                            Exit Do
                        Else
                            selectedItem = lst.Items(lst.SelectedItems(0).Index + 1).Clone
                            selectedItemIndex = lst.SelectedItems(0).Index + 1
                            MoveUp = True
                            NodeIsChild = True
                            linHeirachy = DirectCast(lst.Items(lst.SelectedItems(0).Index + 1).Tag, IHierarchy)
                        End If
                    Loop

                    If NewIndex < 0 Then NewIndex = 0
                Else
                    If MoveUp Then
                        NewIndex = selectedItemIndex - 1
                    Else
                        NewIndex = selectedItemIndex + 1
                    End If
                End If
            Catch ex As Exception
                Return False
            End Try
            lst.Items.Remove(lst.Items.Item(selectedItemIndex))

            If MoveUp Then
                newLstItem = lst.Items.Insert(NewIndex, CType(selectedItem, System.Windows.Forms.ListViewItem))
            Else
                newLstItem = lst.Items.Insert(NewIndex, CType(selectedItem, System.Windows.Forms.ListViewItem))
            End If
            If Not NodeIsChild Then
                newLstItem.Selected = True
                newLstItem.Focused = True
                lst.EnsureVisible(newLstItem.Index)
            End If
            Return True
        End If
        Return False
    End Function
#End Region
End Module


End Namespace
