' Lets the user reorder the hierarchies of a column or row data source and keeps the list view in
' step with the result. The handlers open a FormOrganizeDimensions dialog. It is seeded from the
' saved order in mvarOrganizeDimensions when that still matches mvarSetHierarchies, and from
' mvarSetHierarchies otherwise. The accepted order is stored, the list is rebuilt through
' OrganizeDimensionMembers, and PropertyChanged tells listeners to react. When this source holds
' measures, each organize handler forwards the call to the parent form's column or row data
' source, depending on where measures sit. CheckCPmember copies a CPMember according to its
' option, and the Generate menu swaps the organize button's icon and raises add or remove period
' events.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Strings

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView
#Region " Class Level Variables "

    ''' <summary>
    ''' Builds a new CPMember from the given one: most listed options go through
    ''' CPMember.CreateCPSet with this control's IsAllMember flag, MemberParameter and
    ''' TUP_Hierarchies go through Clone, and any other option yields Nothing, so callers must check
    ''' the result. A Nothing argument throws when its option is read; the Catch below handles that,
    ''' and Nothing is returned.
    ''' </summary>
    Private Function CheckCPmember(TestirajCpMember As CPMember) As CPMember
        Dim ClonedCpMember As CPMember = Nothing
        Try
            ' Select Case True runs the first Case whose comparison is True, so the order of the
            ' Case lines decides which branch wins.
            Select Case True
                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.TUP_LevelID_MemberName
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)

                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.TUP_LevelID
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)

                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.TUP_Member
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)
                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.ADD_Member
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)

                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_LevelIDBased
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)


                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_Name
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)
                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_LevelMembers
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)


                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_Query
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)


                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_LevelMembersSub
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)

                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_LevelList
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)

                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_LevelTopBottom
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)

                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_LevelAll
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)

                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_SuppressFilter
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)


                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_LevelMembersTop
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)

                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_CurrentMembersGreater
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)

                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_CurrentMembersEqual
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)


                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.SET_SingleMembersDescendant
                    ClonedCpMember = CPMember.CreateCPSet(TestirajCpMember, Me.IsAllMember, Nothing)
                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.MemberParameter
                    ClonedCpMember = TestirajCpMember.Clone(TestirajCpMember)
                Case TestirajCpMember.CPMemberOption = CPMember.CPOption.TUP_Hierarchies
                    ClonedCpMember = TestirajCpMember.Clone(TestirajCpMember)

                ' Options not listed above, and any added to the enum later, fall through to
                ' Nothing here.
                Case Else
                    ClonedCpMember = Nothing
            End Select

            Return ClonedCpMember
        Catch ex As Exception
            ' Shows a fixed text instead of ex.Message, then falls through to the final Return
            ' with whatever was assigned before the failure.
            System.Windows.Forms.MessageBox.Show("Convert to CPmember, CheckCPmember", "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
        Return ClonedCpMember
    End Function
#End Region

 
 
#Region "Properties "

    ''' <summary>
    ''' Keeps the first column 24 pixels narrower than the list view on each resize; if there is no
    ''' column yet, Columns(0) throws and the empty Catch ignores it.
    ''' </summary>
    Private Sub QueryDesignerDataSource_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Try
            Me.ListViewControl.Columns(0).Width = Me.ListViewControl.Width - 24
        Catch ex As Exception

        End Try
    End Sub
    Public ReadOnly Property UseGenerateFunction() As Boolean
        Get
            ' Returning Nothing from a Boolean property yields False, so a missing menu item reads
            ' as Generate being off.
            If MenuUseGenerate Is Nothing Then Return Nothing
            Return MenuUseGenerate.Checked AndAlso MenuUseGenerate.Enabled
        End Get
    End Property
    ''' <summary>
    ''' True as soon as any hierarchy has at least one inner function; a Nothing or empty collection
    ''' gives False without looping.
    ''' </summary>
    Public ReadOnly Property IsDimensionFunctionDefined() As Boolean
        Get
            If Me.mvarCPHeirarchies Is Nothing Then Return False
            If mvarCPHeirarchies.Count <= 0 Then Return False
            For Each h As CPHeirarchy In Me.CPHeirarchies
                If h.CPInnerFunctions.Count > 0 Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Changes the icon only while both the menu item and the organize button are enabled;
    ''' otherwise the image is left as it was, even if the check state differs.
    ''' </summary>
    Private Sub OnMenuUseGenerateCheckStateChanged(sender As Object, e As EventArgs) Handles MenuUseGenerate.CheckStateChanged
        Const CHECKED_ As Boolean = True
        Const UNCHECKED_ As Boolean = False

        If Me.MenuUseGenerate.Enabled AndAlso Me.ToolButtonOrganize.Enabled Then

            Select Case Me.MenuUseGenerate.Checked

                Case UNCHECKED_
                    Me.ToolButtonOrganize.Image = Me.ImageList16.Images(ImageListMap16.ChooseDimension)

                Case CHECKED_
                    Me.ToolButtonOrganize.Image = Me.ImageList16.Images(ImageListMap16.Generate)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' The click toggles Checked by hand; setting it raises CheckStateChanged, so the icon above is
    ''' updated before the period event below is raised.
    ''' </summary>
    Private Sub OnGenerate(ByVal sender As Object, ByVal e As EventArgs) Handles MenuUseGenerate.Click
        MenuUseGenerate.Checked = Not CBool(MenuUseGenerate.Checked)
        If MenuUseGenerate.Checked Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.IS_AddPeriods, Nothing)
        Else
            RaiseEvent PropertyChanged(Me, PropertyEnum.IS_RemovePeriods, Nothing)
        End If
    End Sub

#End Region
#Region "Public Overrides"


    ''' <summary>
    ''' A VB event can only be raised from inside its declaring class, so other code calls this to
    ''' fire PropertyChanged on this control's behalf.
    ''' </summary>
    Public Sub ExternalRaisePropertyChangedEvent(ByVal sender As QueryDesignerDataSource, ByVal prop As PropertyEnum, ByRef d As Object)
        RaiseEvent PropertyChanged(sender, prop, d)
    End Sub

    ''' <summary>
    ''' Reorders the hierarchies inside one tuple member rather than the whole set. It acts only
    ''' when the first selected item's Tag is a CPMember with option TUP_Hierarchies. It then adds
    ''' the reordered member as a new list item.
    ''' </summary>
    Public Sub OnMenuReorderTuple(ByVal sender As Object, ByVal e As EventArgs) Handles MenuReorderTuple.Click
        'Caption = "Set Hierarchy Order"
        Dim bSuccess As Boolean
        Try
            Dim cp As CPMember
            Dim set_Hstrings As CPStrings
            ' Compares exact types, so a subclass of ToolStripMenuItem is also rejected.
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub

            If Me.ListViewControl.SelectedItems.Count > 0 Then
                Dim item As System.Windows.Forms.ListViewItem = Me.ListViewControl.SelectedItems(0)
                If item.Tag Is Nothing Then Exit Sub
                If item.Tag.GetType IsNot GetType(CPMember) Then Exit Sub
                cp = CType(item.Tag, CPMember)
                If cp.CPMemberOption <> CPMember.CPOption.TUP_Hierarchies Then Exit Sub
                Dim ws As String
                Dim Diag_cp As CPMember
                Dim NewHierarchyItem As System.Windows.Forms.ListViewItem
                set_Hstrings = New Strings.CPStrings
                set_Hstrings = cp.TupleHierarchiesStrings
                ' A measure source has no hierarchies of its own, so it hands over to the
                ' whole-set organizer of the column or row source; if measures are in neither,
                ' nothing happens.
                If mvarDataType = DataTypeEnum.MeasureData Then
                    Dim p As System.Windows.Forms.Control = Me.Parent.Parent
                    If Me.CPParentForm.IsMeasureInColumn Then
                        Me.CPParentForm.ColumnDataSource.OnToolButtonOrganizeDimensions(sender, e)
                    ElseIf Me.CPParentForm.IsMeasureInRow Then
                        Me.CPParentForm.RowDataSource.OnToolButtonOrganizeDimensions(sender, e)
                    End If
                    Exit Sub
                End If

                '-- Check for Set Hierarchies (test: column: [Pos Per] IS (Dim Product (2)) ... : 
                '   set_Hstrings contains all heirarchy caption strings
                If Me.mvarSetHierarchies.Count <= 0 Then Exit Sub

                ' Rows pass "R" to the dialog; every other non-measure data type passes "C".
                ws = "C"
                If mvarDataType = DataTypeEnum.RowData Then ws = "R"
                Dim f As New FormOrganizeDimensions(Me.Cube, ws)
                f.ImageList16 = ImageList16
                f.ImageList16Olap = ImageList16Olap
                f.SetButtonIcons()
                ' bSuccess is still False at this point, so the dialog is always seeded with the
                ' tuple's own hierarchy strings.
                If False = bSuccess Then
                    f.InitailiseControlState(set_Hstrings)
                End If
                bSuccess = False

                ' The dialog is modal and owned by the parent form when one exists, otherwise by
                ' this control.
                If Not CPParentForm Is Nothing Then
                    f.ShowDialog(CPParentForm)
                    f.SendToBack()
                    CPParentForm.BringToFront()
                Else
                    f.ShowDialog(Me)
                    f.SendToBack()
                    Me.BringToFront()
                End If

                If Not f Is Nothing Then
                    ' Only an accepted dialog takes the new order; a cancel leaves bSuccess False,
                    ' so the method leaves after disposing the form.
                    If f.DialogOk Then
                        bSuccess = True
                        set_Hstrings = f.Heirarchies
                    End If
                End If

                Me.BringToFront()

                ' The form is closed and disposed before the early exit, so it is released on both
                ' paths.
                f.Close()
                f.Dispose()
                f = Nothing

                If bSuccess = False Then Exit Sub

                ' If ReorderHierarchies returns Nothing, the list is left as it was and no event
                ' is raised.
                Diag_cp = cp.ReorderHierarchies(set_Hstrings, cp, Me.Cube)
                If Not Diag_cp Is Nothing Then

                    ' Time dimensions get the TupleHierarchies icon and all others the Hierarchy
                    ' icon.
                    If Diag_cp.Heirarchy.DimensionType = DimensionTypeEnum.MSOLAP_DIM_TIME Then
                        NewHierarchyItem = Me.AddListItem(Diag_cp.Caption, Diag_cp, ImageList16Map.TupleHierarchies)
                    Else
                        NewHierarchyItem = Me.AddListItem(Diag_cp.Caption, Diag_cp, ImageList16Map.Hierarchy)
                    End If
                    ' Sets the Tag explicitly so the new item refers to the reordered member
                    ' whatever AddListItem stored.
                    NewHierarchyItem.Tag = Diag_cp
                    Me.ListViewControl.Refresh()

                    RaiseEvent PropertyChanged(Me, PropertyEnum.None, Nothing)

                    Me.ListViewSelectItem()


                End If

            End If
        Catch ex As Exception
            ' Any failure, including a missing parent form in the measure branch, is shown with
            ' its message and leaves the list unchanged.
            System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub
''' <summary>
''' Reorders all hierarchies of this source through the dialog, then rebuilds the list and raises
''' Explicite_ReorderADOMD so listeners can regenerate the query.
''' </summary>
Public Sub OnToolButtonOrganizeDimensions(sender As Object, e As EventArgs) Handles ToolButtonOrganizeDimensions.Click
        Try

            If Me.mvarDataType = DataTypeEnum.MeasureData Then
                Dim p As System.Windows.Forms.Control = Me.Parent.Parent
                If Me.CPParentForm.IsMeasureInColumn Then
                    Me.CPParentForm.ColumnDataSource.OnToolButtonOrganizeDimensions(sender, e)
                ElseIf Me.CPParentForm.IsMeasureInRow Then
                    Me.CPParentForm.RowDataSource.OnToolButtonOrganizeDimensions(sender, e)
                End If
                Exit Sub
            End If

            ' With fewer than two hierarchies there is nothing to reorder.
            If Me.mvarSetHierarchies.Count <= 1 Then Exit Sub
            Dim ws As String

            ws = "C"
            If Me.mvarDataType = DataTypeEnum.RowData Then ws = "R"
            Dim f As New FormOrganizeDimensions(Me.Cube, ws)
            f.ImageList16 = ImageList16
            f.ImageList16Olap = ImageList16Olap
            f.SetButtonIcons()

            ' The flag first means "the saved order still fits the current hierarchies"; after the
            ' dialog it is reused to mean "the user accepted".
            Dim IsDefaultLoaded As Boolean = True
            Try
                If Me.mvarSetHierarchies.Count <= 1 Then
                    IsDefaultLoaded = False

                ElseIf Me.mvarSetHierarchies.Count <> Me.mvarOrganizeDimensions.Count Then
                    IsDefaultLoaded = False

                Else
                    For i As Integer = 0 To Me.mvarSetHierarchies.Count - 1
                        ' The saved order is reused only if the counts match and every current
                        ' hierarchy is found in it. For example, current {A,B} with saved {B,A}
                        ' seeds B,A; saved {A,C} lacks B, so the dialog is seeded with A,B
                        ' instead.
                        If Me.mvarOrganizeDimensions(Me.mvarSetHierarchies(i)) Is Nothing Then
                            IsDefaultLoaded = False
                            Exit For
                        End If
                    Next i
                    If IsDefaultLoaded Then
                        f.InitailiseControlState(Me.mvarOrganizeDimensions)

                    End If
                End If
            Catch ex As Exception
            End Try
            If Not IsDefaultLoaded Then
                f.InitailiseControlState(Me.mvarSetHierarchies)
            End If
            ' Reset so the flag now records only whether the dialog was accepted.
            IsDefaultLoaded = False


            If Not CPParentForm Is Nothing Then
                f.ShowDialog(CPParentForm)
                f.SendToBack()
                CPParentForm.BringToFront()
            Else
                f.ShowDialog(Me)
                f.SendToBack()
                Me.BringToFront()
            End If

            If Not f Is Nothing Then
                If f.DialogOk Then
                    IsDefaultLoaded = True
                    ' The accepted order replaces the saved one and seeds the dialog next time, as
                    ' long as it still matches.
                    Me.mvarOrganizeDimensions = f.Heirarchies
                End If
            End If
            Me.BringToFront()

            f.Close()
            f.Dispose()
            f = Nothing

            ' A cancelled dialog leaves the list and the saved order untouched and raises no
            ' event.
            If Not IsDefaultLoaded Then Exit Sub

            '-- Produces the set hierarchy string in the ListView
            Me.OrganizeDimensionMembers()
            'Activated in QueryDesigner.OnDataTablePropertyChanged  
            RaiseEvent PropertyChanged(Me, PropertyEnum.Explicite_ReorderADOMD, Nothing)


        Catch ex As Exception
            ' Errors are shown to the user; state already assigned before the failure stays as it
            ' is.
            System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub


    ''' <summary>
    ''' Applies an order given as a string instead of asking the user. It builds and seeds the
    ''' dialog the same way but never shows it. The order always comes from Hstrings, and the list
    ''' is rebuilt and the event raised on every non-measure call that has at least two hierarchies.
    ''' Forwarded measure calls pass an empty Shelp.
    ''' </summary>
    Public Sub OnToolButtonOrganizeDimensions_External(sender As Object, e As EventArgs, Hstrings As String, Optional Shelp As String = "")

        Try


            If Me.mvarDataType = DataTypeEnum.MeasureData Then
                Dim p As System.Windows.Forms.Control = Me.Parent.Parent
                If Me.CPParentForm.IsMeasureInColumn Then
                    Me.CPParentForm.ColumnDataSource.OnToolButtonOrganizeDimensions_External(sender, e, Hstrings, "")
                ElseIf Me.CPParentForm.IsMeasureInRow Then
                    Me.CPParentForm.RowDataSource.OnToolButtonOrganizeDimensions_External(sender, e, Hstrings, "")
                End If

                Exit Sub
            End If

            If Me.mvarSetHierarchies.Count <= 1 Then Exit Sub
            Dim ws As String

            ws = "C"
            If Me.mvarDataType = DataTypeEnum.RowData Then ws = "R"
            Dim f As New FormOrganizeDimensions(Me.Cube, ws)
            f.ImageList16 = ImageList16
            f.ImageList16Olap = ImageList16Olap
            f.SetButtonIcons()

            Dim IsDefaultLoaded As Boolean = True
            Try
                If Me.mvarSetHierarchies.Count <= 1 Then
                    IsDefaultLoaded = False

                ElseIf Me.mvarSetHierarchies.Count <> Me.mvarOrganizeDimensions.Count Then
                    IsDefaultLoaded = False

                Else
                    For i As Integer = 0 To Me.mvarSetHierarchies.Count - 1
                        If Me.mvarOrganizeDimensions(Me.mvarSetHierarchies(i)) Is Nothing Then
                            IsDefaultLoaded = False
                            Exit For
                        End If
                    Next i

                    If IsDefaultLoaded Then
                        f.InitailiseControlState(Me.mvarOrganizeDimensions)
                    End If

                End If
            Catch ex1 As Exception

            End Try

            If Not IsDefaultLoaded Then
                f.InitailiseControlState(Me.mvarSetHierarchies)
            End If
            IsDefaultLoaded = False

            Dim FormHeirarchies As New CPStrings
            ' Splits on "||" and skips the first piece. For example, "X||[A]||[B]" gives the order
            ' [A],[B]. A string without "||" gives an empty order.
            Dim HierarchyNames As String() = Microsoft.VisualBasic.Strings.Split(Hstrings, "||")
            For i As Integer = 1 To HierarchyNames.Length - 1
                FormHeirarchies.Add(HierarchyNames(i))
            Next
            ' Replaces the saved order with the parsed names without checking them against
            ' mvarSetHierarchies.
            mvarOrganizeDimensions = FormHeirarchies

            Me.BringToFront()

            ' The form was only seeded, never shown; it is closed and disposed here.
            f.Close()
            f.Dispose()
            f = Nothing

            '-- Produces the set hierarchy string in the ListView
            Me.OrganizeDimensionMembers()
            'Activated in QueryDesigner.OnDataTablePropertyChanged  
            RaiseEvent PropertyChanged(Me, PropertyEnum.Explicite_ReorderADOMD, Nothing)


        Catch ex As Exception
            ' Errors from the forwarded call or from parsing are shown with their message.
            System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

End Class
End Namespace
