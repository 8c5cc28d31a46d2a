' Supports a query-designer list view panel: it decides the drag-over effect for drops onto the
' list or its delete button, turns toolbar and menu clicks into actions, and deletes selected
' entries. Menu handlers pass the clicked item's Tag upward through PropertyChanged. Toolbar
' buttons find the enclosing Form and call its handlers by name through reflection. Deletion
' removes items, raises NodeIsChecked and reselects a neighbour. mvarDataType decides which
' actions apply, and drag-over records the data format in mvarFormatString.
#Region "Imports"

Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

#End Region

Namespace Controls.MSOlap80.InteropAdomd


    Partial Public Class QueryDesignerDataSource
        Inherits BaseToolBarListView

#Region "Events"

#End Region '' End Events


#Region "Private Datas"

#End Region ' END PRIVATE VARS


#Region "Methods"


        ''' <summary>
        ''' Starts at 34 and picks the icon from CPMemberOption and the hierarchy's dimension type.
        ''' Option 11 gives 60 in any dimension. In a measure-type dimension, option 28 gives 54 and
        ''' anything else gives 53. Elsewhere, 28 gives 35 and the rest stay 34. Example: option 28
        ''' in an ordinary dimension returns 35.
        ''' </summary>
        Private Function CPmemberIconIndex(ByVal M As CPMember) As Integer
            '' bestemmer hvilket ikonnr der skal vises for set eller tuple
            Dim indexNr As Integer = 34 '' Default member
            ' Any exception, such as reading DimensionType through a missing Heirarchy, is
            ' swallowed, and the index reached so far is returned.
            Try
                If M.CPMemberOption = 11 Then ''  Measure
                    indexNr = 60

                ElseIf M.Heirarchy.DimensionType = DimensionTypeEnum.MD_DIMTYPE_MEASURE Then
                    If M.CPMemberOption = 28 Then   ''  Calculated
                        indexNr = 54
                    Else
                        indexNr = 53
                    End If
                Else
                    If M.CPMemberOption = 11 Then ''  Measure
                        indexNr = 60
                    ElseIf M.CPMemberOption = 28 Then ''  Calculated
                        indexNr = 35
                    Else
                        indexNr = 34 '' Default member
                    End If
                End If
            Catch ex As Exception
            End Try
            Return indexNr
        End Function

        ''' <summary>
        ''' Returns False only for the eight option codes listed (27, 7, 9, 13, 4, 5, 14, 30); every
        ''' other code, for instance 11 or 28, returns True.
        ''' </summary>
        Private Function CPmemberIsNotMember(ByVal M As CPMember) As Boolean
            Return Not (M.CPMemberOption = 27 _
                    OrElse M.CPMemberOption = 7 _
                    OrElse M.CPMemberOption = 9 _
                    OrElse M.CPMemberOption = 13 _
                    OrElse M.CPMemberOption = 4 _
                    OrElse M.CPMemberOption = 5 _
                    OrElse M.CPMemberOption = 14 _
                    OrElse M.CPMemberOption = 30)
        End Function

        ''' <summary>
        ''' Builds a multi-line display text with each hierarchy name of the measure's tuple on its
        ''' own line, indented by ten spaces.
        ''' </summary>
        Private Function HierarchiesList(ByVal myMeasure As Measure) As String
            Dim listOfStrings() As String
            Dim hName As String
            Dim rString As String
            Dim tempRstring As String

            ' TupleHierarchies holds names separated by five pipes, so each array entry is one
            ' hierarchy name.
            listOfStrings = Split(myMeasure.TupleHierarchies, "|||||")

            rString = ""
            For Each hName In listOfStrings
                ' Two pipes are appended as a temporary line marker. Example: "[A]|||||[B]"
                ' becomes "          [A]||          [B]||".
                rString &= "          " & hName & "||"
            Next
            ' Drops the trailing marker so the result does not end in an empty line.
            rString = rString.Substring(0, rString.Length - 2)
            ' Every remaining "||" becomes CR LF. The example gives "          [A]" and "
            ' [B]" on two lines.
            tempRstring = Replace(rString, "||", vbCrLf)
            Return tempRstring
        End Function

        ''' <summary>
        ''' Tells whether the measure's tuple names the given hierarchy, by matching its unique name
        ''' against each five-pipe-separated entry of TupleHierarchies.
        ''' </summary>
        Private Function DoesMeasureTupleContainsHierarchy(ByVal cpm As Measure, ByVal inputH As IHierarchy) As Boolean
            Dim hierarchyNames() As String
            Dim hName As String

            hierarchyNames = Split(cpm.TupleHierarchies, "|||||")

            If hierarchyNames.Length > 0 Then
                For Each hName In hierarchyNames
                    ' The comparison ignores case; the tuple entry is trimmed but the unique name
                    ' is not. Example: " [Date].[Year] " matches "[date].[year]".
                    If hName.ToLower.Trim.Equals(CType(inputH.Heirarchy, BaseObject).UniqueName.ToLower) Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

#End Region '' END METHODS


#Region "Private Events"

        Protected Overrides Sub OnListViewDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        End Sub

        Protected Overrides Sub OnListViewDragLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        End Sub

        ''' <summary>
        ''' Sets e.Effect while something is dragged over this panel, checking in order: the second
        ''' column of an item, the sender, catalog files, list items from this or another designer,
        ''' and metadata objects.
        ''' </summary>
        Protected Overrides Sub OnListViewDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

            Dim obj As System.Windows.Forms.ListViewItem
            Dim coord As Drawing.Point
            Dim subItem As System.Windows.Forms.ListViewItem.ListViewSubItem
            ' Dropping onto the second column (SubItems(1)) of an item allows Copy or Move at
            ' once, skipping every later check. Any exception in this hit test is swallowed, and
            ' the checks below decide.
            Try
                With Me.ListViewControl
                    coord = .PointToClient(New Drawing.Point(e.X, e.Y))
                    obj = .GetItemAt(coord.X, coord.Y)
                    subItem = .HitTest(coord).SubItem
                    ' Subitems are matched by hash code. GetItemAt and HitTest both use the client
                    ' point computed from the screen coordinates in e.
                    If obj IsNot Nothing AndAlso subItem IsNot Nothing AndAlso obj.SubItems.Count > 0 AndAlso obj.SubItems(1).GetHashCode = subItem.GetHashCode Then
                        e.Effect = DragDropEffects.Copy Or DragDropEffects.Move
                        Exit Sub
                    End If
                End With
            Catch ex As Exception
            End Try
            ' For a sender other than the list view, only the toolbar delete button accepts the
            ' drag, as a Move. Every other control gets None.
            If Not (TypeOf sender Is ListView) Then
                '' Delete button on toolbar
                If sender Is ToolButtonDelete Then
                    e.Effect = DragDropEffects.Move
                    Exit Sub
                Else
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If
            End If

            '' SharePlayer Explorer dragdrop
            If e.Data.GetDataPresent("GarroTix.CubePlayer.Viewer.CPCatalogFile") Then
                ' Catalog files dragged from the explorer are always accepted as a copy.
                e.Effect = DragDropEffects.Copy
                '' Inter-ListView DataPlacement
            ElseIf e.Data.GetDataPresent("System.Windows.Forms.ListViewItem") Then
                Dim lviNew As System.Windows.Forms.ListViewItem
                Dim lviOld As System.Windows.Forms.ListViewItem
                Dim coPoint As New Drawing.Point(e.X, e.Y)
                Dim dropPoint As System.Drawing.Point = ListViewControl.PointToClient(coPoint)
                lviOld = CType(e.Data.GetData("System.Windows.Forms.ListViewItem"), System.Windows.Forms.ListViewItem)
                ' Source and target list views are compared by hash code to tell a reordering
                ' within this panel from a move between panels.
                If lviOld.ListView.GetHashCode = Me.ListViewControl.GetHashCode Then
                    ' Same ListView
                    lviNew = Me.ListViewControl.GetItemAt(dropPoint.X, dropPoint.Y)
                    ' When the pointer is over no item, e.Effect is not set here. Hovering over
                    ' the dragged item itself gives None, so it cannot be dropped onto itself.
                    If Not lviNew Is Nothing Then
                        If lviOld.Index <> lviNew.Index Then
                            e.Effect = DragDropEffects.Move
                        Else
                            e.Effect = DragDropEffects.None
                        End If
                    End If
                Else
                    'Other ListView
                    Dim lviw As ListView = lviOld.ListView
                    ' The source list view's Parent is cast to QueryDesignerDataSource; its
                    ' DataType decides whether the move is allowed.
                    Dim QueryDesigner As QueryDesignerDataSource = CType(lviw.Parent, QueryDesignerDataSource) '' Extract the QD object from the ListViewControl

                    ' Items may move between the row, column and filter panels in any direction,
                    ' but never into the same kind of panel. Anything involving measure data gets
                    ' None.
                    If Me.mvarDataType = DataTypeEnum.RowData AndAlso (QueryDesigner.DataType = DataTypeEnum.ColumnData Or QueryDesigner.DataType = DataTypeEnum.FilterData) Then
                        '' Moving into from Column or Filter
                        e.Effect = DragDropEffects.Move
                    ElseIf Me.mvarDataType = DataTypeEnum.ColumnData AndAlso (QueryDesigner.DataType = DataTypeEnum.RowData Or QueryDesigner.DataType = DataTypeEnum.FilterData) Then
                        '' Moving into from Row or Filter
                        e.Effect = DragDropEffects.Move

                    ElseIf Me.mvarDataType = DataTypeEnum.FilterData AndAlso (QueryDesigner.DataType = DataTypeEnum.RowData Or QueryDesigner.DataType = DataTypeEnum.ColumnData) Then
                        '' Moving into from Row or Column
                        e.Effect = DragDropEffects.Move
                    Else
                        e.Effect = DragDropEffects.None
                    End If
                End If
            ElseIf Not Me.mvarAllowDragDrop Then
                '' invalid listview for metadata dragdrop, exit here
                e.Effect = DragDropEffects.None

            ElseIf Me.mvarAllowDragDrop Then

                '' Listview created dragdrop for metadata
                Dim strFormats() As String
                Dim singleFormatString As String
                Dim strFormat As String
                Dim intI As Integer

                '' get format stored-string
                strFormats = e.Data.GetFormats()
                ' mvarFormatString is cleared before the formats are read, so a rejected drag
                ' leaves it empty.
                singleFormatString = ""
                Me.mvarFormatString = singleFormatString

                ' When more than one format is offered, the sub exits without setting e.Effect, so
                ' the effect stays as it was.
                If Not strFormats Is Nothing Then
                    '' the format-string is stored as items
                    '' if there is only one string, it is the classname
                    '' else the string must be concatenated
                    If strFormats.Length > 1 Then
                        '' unknown format
                        Exit Sub
                    Else
                        '' concatenate string
                        For intI = strFormats.GetLowerBound(0) To strFormats.GetUpperBound(0)
                            ' With at most one format, the loop simply copies that format name.
                            singleFormatString &= strFormats(intI)
                        Next intI
                        '' store format
                        Me.mvarFormatString = singleFormatString
                    End If

                    ' The format name is the full type name of the dragged metadata object. Only
                    ' the nine types listed are accepted, each as a Copy.
                    strFormat = singleFormatString
                    Select Case strFormat
                        Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).FullName
                            e.Effect = DragDropEffects.Copy
                        Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).FullName
                            e.Effect = DragDropEffects.Copy
                        Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).FullName
                            e.Effect = DragDropEffects.Copy
                        Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).FullName
                            e.Effect = DragDropEffects.Copy
                        Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup).FullName
                            e.Effect = DragDropEffects.Copy
                        Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).FullName
                            e.Effect = DragDropEffects.Copy
                        Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).FullName
                            e.Effect = DragDropEffects.Copy
                        Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet).FullName
                            e.Effect = DragDropEffects.Copy
                        Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery).FullName
                            e.Effect = DragDropEffects.Copy
                        ' Any other format, including an empty string when no format was offered,
                        ' refuses the drop.
                        Case Else
                            '' unknown object, don't drop
                            e.Effect = DragDropEffects.None
                    End Select
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises PropertyChanged with LeftAsInternal and the menu item's Tag, for the owning
        ''' designer to build a set.
        ''' </summary>
        Private Sub OnMenuCreateSet(ByVal sender As Object, ByVal e As System.EventArgs)
            ' empty
            If sender Is Nothing Then Exit Sub

            Dim smi As System.Windows.Forms.ToolStripMenuItem

            ' An exact type comparison, so a class derived from ToolStripMenuItem is also ignored.
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
            smi = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
            If smi Is Nothing Then Exit Sub
            ' A menu item without a Tag has nothing to forward and is ignored.
            If smi.Tag Is Nothing Then Exit Sub

            '' forward the event from ListView to QueryDesigner
            RaiseEvent PropertyChanged(Me, PropertyEnum.LeftAsInternal, smi.Tag)
        End Sub

        ''' <summary>
        ''' Same checks as the set handler, but forwards the Tag with RightAsInternal.
        ''' </summary>
        Private Sub OnMenuCreateTuple(ByVal sender As Object, ByVal e As System.EventArgs)
            ' empty
            If sender Is Nothing Then Exit Sub

            Dim smi As System.Windows.Forms.ToolStripMenuItem

            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
            smi = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
            If smi Is Nothing Then Exit Sub
            If smi.Tag Is Nothing Then Exit Sub

            '' forward the event from ListView to QueryDesigner
            RaiseEvent PropertyChanged(Me, PropertyEnum.RightAsInternal, smi.Tag)
        End Sub


        ''' <summary>
        ''' Runs when the toolbar delete button is clicked. It passes Me to _do_delete, which then
        ''' works on this panel's own list.
        ''' </summary>
        Private Sub OnMenuDeleteMember(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonDelete.Click
            '' Delete member from selected ListView (invoked from QueryDesigner)
            If sender Is Nothing Then Exit Sub
            ' Only a ToolStripButton sender is accepted, so a call from another control type does
            ' nothing.
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripButton) Then Exit Sub

            If Me.ListViewControl.SelectedItems.Count > 0 Then
                Me._do_delete(Me)

            Else
                ' tell user, what actions are waiting
                MessageBox.Show("To delete, you have to select one or more elements", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Sub

        ''' <summary>
        ''' Asks the enclosing form to drop empty columns or rows, depending on whether this panel
        ''' holds column or row data. A measure panel ignores the click.
        ''' </summary>
        Private Sub OnMenuToolButtonNonEmpty(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonNonEmpty.Click
            Dim myForm As Form, tMethod As Reflection.MethodInfo

            If sender Is Nothing Then Exit Sub
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripButton) Then Exit Sub
            If Me.mvarDataType = DataTypeEnum.MeasureData Then Exit Sub

            ' The form is reached four Parent levels above CPParentForm. A different nesting makes
            ' the cast fail.
            myForm = CType(Me.CPParentForm.Parent.Parent.Parent.Parent, System.Windows.Forms.Form)

            tMethod = Nothing

            ' A filter panel matches neither branch, so tMethod stays Nothing and nothing is
            ' called.
            If Me.mvarDataType = DataTypeEnum.ColumnData Then

                ' call the method DiscardEmptyColumns on Designer 
                tMethod = myForm.GetType.GetMethod("OnMenuTGSDiscardEmptyColumns", New Type() {GetType(Object), GetType(System.EventArgs)})

            ElseIf Me.mvarDataType = DataTypeEnum.RowData Then
                ' call the method DiscardEmptyRows on Designer

                tMethod = myForm.GetType.GetMethod("OnMenuTGSDiscardEmptyRows", New Type() {GetType(Object), GetType(System.EventArgs)})

            End If
            ' Type.GetMethod with only a name and parameter types searches public methods, so a
            ' non-public or renamed handler leaves tMethod Nothing and the click does nothing.
            If Not tMethod Is Nothing Then
                ' The form's handler receives this panel as sender and EventArgs.Empty.
                tMethod.Invoke(myForm, New Object() {Me, EventArgs.Empty})
            End If
        End Sub

        ''' <summary>
        ''' Swaps measures between rows and columns on the enclosing form, then relabels the button
        ''' from the position the form reports afterwards.
        ''' </summary>
        Private Sub OnMenuChangeMeasurePosition(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonMeasurePosition.Click
            Dim myForm As Form, tMethod As Reflection.MethodInfo

            If sender Is Nothing Then Exit Sub
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripButton) Then Exit Sub
            If Me.mvarDataType <> DataTypeEnum.MeasureData Then Exit Sub

            myForm = CType(Me.CPParentForm.Parent.Parent.Parent.Parent, System.Windows.Forms.Form)

            tMethod = Nothing
            ' Example: with measures in rows, OnMenuTGSMeasureInColumn is invoked. If neither flag
            ' is set, no method is called.
            If Me.CPParentForm.IsMeasureInRow Then
                ' call the method MeasureInColumn on Designer 
                tMethod = myForm.GetType.GetMethod("OnMenuTGSMeasureInColumn", New Type() {GetType(Object), GetType(System.EventArgs)})

            ElseIf Me.CPParentForm.IsMeasureInColumn Then
                ' call the method MeasureInRow on Designer and switch position

                tMethod = myForm.GetType.GetMethod("OnMenuTGSMeasureInRow", New Type() {GetType(Object), GetType(System.EventArgs)})

            End If
            If Not tMethod Is Nothing Then
                tMethod.Invoke(myForm, New Object() {Me, EventArgs.Empty})
            End If

            ' The label is read after the invocation, so it shows the new position. If
            ' IsMeasureInColumn is still False, the rows text is shown.
            If Me.CPParentForm.IsMeasureInColumn Then
                ToolButtonMeasurePosition.Text = My.Resources.CubePlayerLocalization.Z0021_MEASURES_IN_COLUMNS
            Else
                ToolButtonMeasurePosition.Text = My.Resources.CubePlayerLocalization.Z0021_MEASURES_IN_ROWS
            End If
        End Sub

        ''' <summary>
        ''' On mouse-up over the create menu, forwards the item's Tag with ExpandMember through
        ''' PropertyChanged, after the same sender and Tag checks as the set and tuple handlers.
        ''' </summary>
        Private Shadows Sub OnMenuCreateMember(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCreate.MouseUp
            ' empty
            If sender Is Nothing Then Exit Sub

            Dim smi As System.Windows.Forms.ToolStripMenuItem

            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
            smi = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
            If smi Is Nothing Then Exit Sub
            If smi.Tag Is Nothing Then Exit Sub

            '' forward the event from ListView to QueryDesigner
            RaiseEvent PropertyChanged(Me, PropertyEnum.ExpandMember, smi.Tag)
        End Sub


        ''' <summary>
        ''' Only a left-button release deletes. The menu item passed as sender is not a
        ''' QueryDesignerDataSource, so _do_delete works on this panel.
        ''' </summary>
        Private Shadows Sub OnMenuDelete(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuDelete.MouseUp
            '' Delete member from selected ListView
            If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

            Me._do_delete(sender)

        End Sub
        ''' <summary>
        ''' True when a measure with the same unique name, compared case-insensitively, exists in
        ''' any default measure group of the cube's measure level.
        ''' </summary>
        Private Function IsMeasureFromServer(ByVal mm As Measure) As Boolean
            Dim selectedMg As CPMeasureGroup
            Dim serverMeasure As Measure
            For Each selectedMg In Me.Cube.MeasureLevel.DefaultMeasureGroups
                For Each serverMeasure In selectedMg.Measures
                    If mm.UniqueName.ToUpper = serverMeasure.UniqueName.ToUpper Then
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

        ''' <summary>
        ''' Removes the selected items from the list of the designer named by sender, or from this
        ''' one. It then raises NodeIsChecked and moves the selection to the item that takes the
        ''' first removed item's place.
        ''' </summary>
        Public Sub _do_delete(ByVal sender As Object)
            '' Delete member from selected ListView
            Dim lvw As ListView
            Dim queryDesigner As QueryDesignerDataSource
            Dim itemSelect As System.Windows.Forms.ListViewItem
            Dim itemToRem As System.Windows.Forms.ListViewItem
            Dim blnRecurs As Boolean
            Dim intDefaultSelIndex As Integer = 0
            Dim SelectedMeasure As Measure
            If TypeOf sender Is QueryDesignerDataSource Then
                ' if this sub is not called recursively - don't use sender as source!
                queryDesigner = CType(sender, QueryDesignerDataSource)
                lvw = queryDesigner.ListViewControl
            Else
                ' if this sub is a called recursively - use sender as source!
                lvw = Me.ListViewControl
                queryDesigner = Me
            End If
            ' Another designer instance is handled by letting it run this method on itself;
            ' instances are compared by hash code.
            If queryDesigner.GetHashCode <> Me.GetHashCode Then
                queryDesigner._do_delete(queryDesigner)
                Exit Sub
            End If

            If lvw.Items Is Nothing Then Exit Sub
            If lvw.Items.Count <= 0 Then Exit Sub

            If lvw.SelectedItems.Count > 0 Then
                ' In a measure panel, if only some items are selected, each selected measure is
                ' checked against the unselected ones before it is removed.
                If Me.DataType = DataTypeEnum.MeasureData Then

                    blnRecurs = False
                    If lvw.SelectedItems.Count <> lvw.Items.Count Then
                        ' gem index for første selectede element
                        intDefaultSelIndex = CInt(lvw.SelectedItems(0).Index)
                        '' SELECT ALL
                        For Each itemSelect In lvw.SelectedItems
                            '' Force a user to select all items with defined 

                            blnRecurs = False
                            For Each itemToRem In lvw.Items
                                If itemSelect.Tag.GetType Is GetType(Measure) Then
                                    SelectedMeasure = CType(itemToRem.Tag, Measure)
                                    If Not itemToRem.Selected Then
                                        ' Stops with an error when an unselected measure's
                                        ' MemberExpression contains the selected measure's unique
                                        ' name and the selected measure is not a server measure.
                                        If itemSelect.Tag.GetType Is GetType(Measure) AndAlso SelectedMeasure.MemberExpression.Contains(CType(itemSelect.Tag, Measure).UniqueName) AndAlso Not IsMeasureFromServer(CType(itemSelect.Tag, Measure)) Then
                                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE + " " + vbCrLf + vbCrLf + "               " + CType(itemSelect.Tag, Measure).UniqueName + " " + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_1 + vbCrLf + vbCrLf + "               " + CType(itemToRem.Tag, Measure).UniqueName + " " + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_2 + "." + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_2_1 + ", " + My.Resources.CubePlayerLocalization.Z0065_REFERENCED_MEASURE_2_2 + ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            ' Returning here skips the refresh, the NodeIsChecked
                                            ' event and the reselection below.
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            Next

                            If Not blnRecurs Then
                                lvw.Items.Remove(itemSelect)
                            End If
                        Next


                    Else
                        ' With every item selected, none is left to hold a reference, so all are
                        ' removed without the check.
                        intDefaultSelIndex = lvw.SelectedItems(0).Index
                        For Each itemToRem In lvw.SelectedItems
                            '' Force a user to select all items with defined
                            lvw.Items.Remove(itemToRem)
                        Next
                    End If

                Else
                    intDefaultSelIndex = lvw.SelectedItems(0).Index
                    For Each itemSelect In lvw.SelectedItems
                        lvw.Items.Remove(itemSelect)
                    Next
                End If
            Else
                Exit Sub
            End If

            lvw.Refresh()
            ' When the list becomes empty, the delete button is disabled and hidden before and
            ' after NodeIsChecked is raised, so listeners cannot leave it showing.
            If lvw.Items.Count = 0 Then
                If Not Me.ToolButtonDelete Is Nothing Then
                    Me.ToolButtonDelete.Enabled = False
                    Me.ToolButtonDelete.Visible = False
                End If


                RaiseEvent PropertyChanged(Me, PropertyEnum.NodeIsChecked, Nothing)
                If Not Me.ToolButtonDelete Is Nothing Then
                    Me.ToolButtonDelete.Enabled = False
                    Me.ToolButtonDelete.Visible = False
                End If
            Else
                RaiseEvent PropertyChanged(Me, PropertyEnum.NodeIsChecked, Nothing)
            End If

            '' laver select
            If lvw.Items.Count > 0 Then
                lvw.SelectedItems.Clear()

                ' Example: the selection started at index 2 and 4 items remain, so 3 > 2 selects
                ' index 2. If it started at 4, 3 > 4 fails and the last item, index 3, is
                ' selected.
                If (lvw.Items.Count - 1) > intDefaultSelIndex Then
                    lvw.Items(intDefaultSelIndex).Selected = True
                Else
                    lvw.Items(lvw.Items.Count - 1).Selected = True
                End If
                ' Scrolls so that the newly selected item is visible.
                lvw.EnsureVisible(lvw.SelectedItems(0).Index)
            End If

        End Sub

        Private Shadows Sub OnMenuExtendedProperties(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuMemberFunctions.MouseUp
            If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub
        End Sub

        ''' <summary>
        ''' Only a left-button release on the menu item calls MoveUpDown, always with False.
        ''' </summary>
        Private Shadows Sub OnMenuMoveDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuMoveDown.MouseUp

            '' Move Down Selected Element
            If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

            Me.MoveUpDown(False)
        End Sub

#End Region  '' END PRIVATE EVENTS


    End Class ' end QueryDesignerDataSource


End Namespace ' ENDNAMESPACE
