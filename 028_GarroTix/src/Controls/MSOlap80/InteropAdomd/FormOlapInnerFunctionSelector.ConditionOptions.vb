' Builds a parameter dialog for an inner OLAP function. It rebuilds a calculated member from a
' delimited helper string, and it manages option controls that write distinct numeric codes into
' txtValue. It also appends clipboard elements to GridMembers as one member per hierarchy.
' GridMembers row 0 is never treated as a member row. Every data row carries its source object in
' UserData, and CheckHierarchyInGrid reads that UserData to reject a second element from an
' already listed hierarchy. The radio-button handlers keep their groups exclusive by hand, so
' adding an option means editing every sibling handler.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapInnerFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region " Declarations "

#End Region


    ''' <summary>
    ''' Scans the records in the parser function's helper expression and returns a new calculated
    ''' member for the first record whose UNIQUENAMETOCOMPARE equals NameString, ignoring case.
    ''' Server-defined records, records of TYPE "LCS" and records whose hierarchy or default member
    ''' cannot be resolved in MyCube are skipped. Returns Nothing when no record matches or when any
    ''' step throws.
    ''' </summary>
    Private Function ExtractDefinitionFromHelperString_Newversion(ByVal NameString As String, ByVal MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember
        ' Format: records are joined by "€$€$€$€$€", fields inside a record by "€€||€€||€€", and
        ' each field is a KEY|=|;VALUE pair.
        Dim MyExpression As String = mvarParserFunction.FunctionHelperExpression

        Dim LocalCalculatedMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = Nothing
        Dim StoredNameToCompare As String = ""
        Dim MemberType As String = ""

        ' A quick exit: without the ISSERVERDEFINED marker anywhere, the string is not treated as
        ' helper data at all.
        If MyExpression.Contains("ISSERVERDEFINED") = False Then Return Nothing

        Dim MemberCount As String() = Split(MyExpression, "€$€$€$€$€")
        If MemberCount.Length < 1 Then Return Nothing

        ' Any exception, including an empty Levels collection on a resolved hierarchy, aborts the
        ' whole scan, shows an error box and falls through to Return Nothing.
        Try
            For Each l As String In MemberCount


                Dim FirstLevelArray As String() = Split(l, "€€||€€||€€")
                Dim StringHeirarchy As String = ""
                Dim ISSERVERDEFINED As Boolean = False
                ' Reset per record so a TYPE or comparison name from an earlier record cannot leak
                ' into a record that lacks those keys.
                StoredNameToCompare = ""
                MemberType = ""

                For Each s As String In FirstLevelArray

                    ' A field counts only when it splits into exactly two parts with a non-empty
                    ' value. For example, "HIERARCHY|=|;[Time].[Calendar]" gives ("HIERARCHY",
                    ' "[Time].[Calendar]"), while "NAME|=|;" or a value containing "|=|;" is
                    ' ignored.
                    Dim SecondLevelArray As String() = Split(s, "|=|;")
                    If SecondLevelArray.Length = 2 Then
                        If (SecondLevelArray(1) <> "") Then
                            If SecondLevelArray(0) = "ISSERVERDEFINED" Then
                                If SecondLevelArray(1) = "YES" Then
                                    ISSERVERDEFINED = True
                                End If
                                ' The first ISSERVERDEFINED key ends the search whatever its
                                ' value, so a later duplicate key in the same record is never
                                ' read.
                                Exit For
                            End If
                        End If
                    End If

                Next

                ' Records flagged YES take the empty branch and produce nothing; only other
                ' records are rebuilt.
                If ISSERVERDEFINED = True Then
                Else
                    ' First non-empty HIERARCHY field wins because of the Exit For.
                    For Each s As String In FirstLevelArray

                        Dim SecondLevelArray As String() = Split(s, "|=|;")
                        If SecondLevelArray.Length = 2 Then
                            If (SecondLevelArray(1) <> "") Then
                                If SecondLevelArray(0) = "HIERARCHY" Then
                                    StringHeirarchy = SecondLevelArray(1)
                                    Exit For
                                End If
                            End If
                        End If

                    Next

                    Dim myHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
                    ' An empty or unknown hierarchy name leaves myHeirarchy as Nothing, and the
                    ' record is skipped below.
                    If Not StringHeirarchy = "" Then myHeirarchy = MyCube.HeirarchyFromUniqueName(StringHeirarchy)


                    If myHeirarchy Is Nothing Then
                        GoTo Jump
                    End If

                    ' The new member is seeded from the default member of the hierarchy's first
                    ' level, so the hierarchy must expose at least one level.
                    Dim defaultMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = MyCube.MemberFromUniqueName(myHeirarchy.Levels(0).HierarchyDefaultMember)

                    If defaultMember Is Nothing Then
                        GoTo Jump
                    End If

                    LocalCalculatedMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember(defaultMember)

                    ' Unlike the two earlier passes, this loop has no Exit For, so a duplicated
                    ' key here keeps its last non-empty value.
                    For Each s As String In FirstLevelArray

                        Dim SecondLevelArray As String() = Split(s, "|=|;")
                        If SecondLevelArray.Length = 2 Then
                            If (SecondLevelArray(1) <> "") Then

                                If SecondLevelArray(0) = "UNIQUENAME" Then
                                    LocalCalculatedMember.UniqueName = SecondLevelArray(1)
                                ElseIf SecondLevelArray(0) = "CAPTION" Then
                                    LocalCalculatedMember.Caption = SecondLevelArray(1)
                                ElseIf SecondLevelArray(0) = "NAME" Then
                                    LocalCalculatedMember.Name = SecondLevelArray(1)
                                ElseIf SecondLevelArray(0) = "EXPRESSION" Then
                                    LocalCalculatedMember.Expression = SecondLevelArray(1)
                                ElseIf SecondLevelArray(0) = "UNIQUENAMETOCOMPARE" Then
                                    ' UNIQUENAMETOCOMPARE and TYPE are only read for matching and
                                    ' filtering; they are not copied onto the member.
                                    StoredNameToCompare = SecondLevelArray(1)
                                ElseIf SecondLevelArray(0) = "TYPE" Then
                                    MemberType = SecondLevelArray(1)
                                End If


                            End If
                        End If

                    Next


                    ' Records of type "LCS" are built and then discarded, so they can never be
                    ' returned.
                    If MemberType = "LCS" Then
                        GoTo Jump
                    End If

                    ' Comparison upper-cases both sides. For example, a stored
                    ' "[Measures].[Margin]" matches a NameString of "[measures].[margin]", and the
                    ' first such record is returned immediately.
                    If StoredNameToCompare.ToUpper = NameString.ToUpper Then
                        Return (LocalCalculatedMember)
                    End If

Jump:

                End If


            Next
        Catch ex As Exception
            ' Shown once for the whole scan, after which the method returns Nothing even if
            ' earlier records were fine.
            MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        Return Nothing
    End Function

    Public Sub SetText(ByVal MyText As String)
        Me.txtName.Text = MyText
    End Sub

    ''' <summary>
    ''' Checked writes -99 into txtValue and unchecked writes 0, so the numeric field doubles as the
    ''' carrier for this option.
    ''' </summary>
    Private Sub checkOrderByKey_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkOrderByKey.CheckedChanged
        If (Me.checkOrderByKey.Checked) Then
            Me.txtValue.Value = -99
        Else
            Me.txtValue.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Each preserve option writes its own code into txtValue: -88, -888 or -8888. Unchecking the
    ''' siblings raises their CheckedChanged too, but those handlers act only when checked, so no
    ''' loop occurs.
    ''' </summary>
    Private Sub rb_preserve_none_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_preserve_none.CheckedChanged
        If (Me.rb_preserve_none.Checked) Then
            txtValue.Value = -88
            rb_preserve_all.Checked = False
            rb_preserve_parent.Checked = False
        End If
    End Sub

    Private Sub rb_preserve_parent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_preserve_parent.CheckedChanged
        If (Me.rb_preserve_parent.Checked) Then
            txtValue.Value = -888
            rb_preserve_all.Checked = False
            rb_preserve_none.Checked = False
        End If
    End Sub

    Private Sub rb_preserve_all_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_preserve_all.CheckedChanged
        If (Me.rb_preserve_all.Checked) Then
            txtValue.Value = -8888
            rb_preserve_none.Checked = False
            rb_preserve_parent.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' The eight comparison radio buttons are kept mutually exclusive here by hand: each handler,
    ''' when its button becomes checked, clears the other seven and ignores being unchecked.
    ''' </summary>
    Private Sub rbStartsWith_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbStartsWith.CheckedChanged
        If (Me.rbStartsWith.Checked) Then
            rbContains.Checked = False
            rbEndWith.Checked = False
            rbEqual.Checked = False
            rbGreatherThen.Checked = False
            rbSmallerThen.Checked = False
            rbGreaterOrEqual.Checked = False
            rbSmallerOrEqual.Checked = False
        End If
    End Sub

    Private Sub rbContains_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbContains.CheckedChanged
        If (Me.rbContains.Checked) Then
            rbStartsWith.Checked = False
            rbEndWith.Checked = False
            rbEqual.Checked = False
            rbGreatherThen.Checked = False
            rbSmallerThen.Checked = False
            rbGreaterOrEqual.Checked = False
            rbSmallerOrEqual.Checked = False
        End If
    End Sub

    Private Sub rbEndWith_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbEndWith.CheckedChanged
        If (Me.rbEndWith.Checked) Then
            rbStartsWith.Checked = False
            rbContains.Checked = False
            rbEqual.Checked = False
            rbGreatherThen.Checked = False
            rbSmallerThen.Checked = False
            rbGreaterOrEqual.Checked = False
            rbSmallerOrEqual.Checked = False
        End If
    End Sub

    Private Sub rbEqual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbEqual.CheckedChanged
        If (Me.rbEqual.Checked) Then
            rbStartsWith.Checked = False
            rbContains.Checked = False
            rbEndWith.Checked = False
            rbGreatherThen.Checked = False
            rbSmallerThen.Checked = False
            rbGreaterOrEqual.Checked = False
            rbSmallerOrEqual.Checked = False
        End If
    End Sub

    Private Sub rbGreatherThen_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbGreatherThen.CheckedChanged
        If (Me.rbGreatherThen.Checked) Then
            rbStartsWith.Checked = False
            rbContains.Checked = False
            rbEndWith.Checked = False
            rbEqual.Checked = False
            rbSmallerThen.Checked = False
            rbGreaterOrEqual.Checked = False
            rbSmallerOrEqual.Checked = False
        End If
    End Sub

    Private Sub rbSmallerThen_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSmallerThen.CheckedChanged
        If (Me.rbSmallerThen.Checked) Then
            rbStartsWith.Checked = False
            rbContains.Checked = False
            rbEndWith.Checked = False
            rbEqual.Checked = False
            rbGreatherThen.Checked = False
            rbGreaterOrEqual.Checked = False
            rbSmallerOrEqual.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Shows and enables the comparison options, text box and case checkbox when checked, and hides
    ''' and disables them when unchecked. The member grid gets the opposite visibility. Both
    ''' branches hide cmbCondition and reset txtValue to 10, so toggling discards any code a
    ''' preserve or order option wrote earlier.
    ''' </summary>
    Private Sub CheckBoxTextCondition_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxTextCondition.CheckedChanged
        If (Me.CheckBoxTextCondition.Checked) Then
            rbStartsWith.Visible = True
            rbContains.Visible = True
            rbEndWith.Visible = True
            rbEqual.Visible = True
            rbSmallerThen.Visible = True
            rbGreatherThen.Visible = True
            rbSmallerOrEqual.Visible = True
            rbGreaterOrEqual.Visible = True
            TextBoxTextCondition.Visible = True
            TextConditionsEnable(True)
            CheckBoxCaseSensitive.Visible = True

            TextBoxTextCondition.ReadOnly = False
            SetGridmembersVisible(False)
            cmbCondition.Visible = False
            txtValue.Value = 10
        Else
            rbStartsWith.Visible = False
            rbContains.Visible = False
            rbEndWith.Visible = False
            rbEqual.Visible = False
            rbSmallerThen.Visible = False
            rbGreatherThen.Visible = False
            rbSmallerOrEqual.Visible = False
            rbGreaterOrEqual.Visible = False
            TextBoxTextCondition.Visible = False
            TextConditionsEnable(False)
            SetGridmembersVisible(True)
            CheckBoxCaseSensitive.Visible = False
            cmbCondition.Visible = False
            txtValue.Value = 10
        End If
    End Sub

    ''' <summary>
    ''' Sets Enabled on the eight comparison buttons, the condition text box and the
    ''' case-sensitivity checkbox together; visibility is handled separately by the caller.
    ''' </summary>
    Private Sub TextConditionsEnable(ByVal IsEnabled As Boolean)
        rbStartsWith.Enabled = IsEnabled
        rbContains.Enabled = IsEnabled
        rbEndWith.Enabled = IsEnabled
        rbEqual.Enabled = IsEnabled
        rbSmallerThen.Enabled = IsEnabled
        rbGreatherThen.Enabled = IsEnabled
        rbSmallerOrEqual.Enabled = IsEnabled
        rbGreaterOrEqual.Enabled = IsEnabled
        TextBoxTextCondition.Enabled = IsEnabled
        CheckBoxCaseSensitive.Enabled = IsEnabled
    End Sub



    Private Sub rbGreaterOrEqual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbGreaterOrEqual.CheckedChanged
        If (Me.rbGreaterOrEqual.Checked) Then
            rbStartsWith.Checked = False
            rbContains.Checked = False
            rbEndWith.Checked = False
            rbEqual.Checked = False
            rbGreatherThen.Checked = False
            rbSmallerThen.Checked = False
            rbSmallerOrEqual.Checked = False
        End If
    End Sub

    Private Sub rbSmallerOrEqual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSmallerOrEqual.CheckedChanged
        If (Me.rbSmallerOrEqual.Checked) Then
            rbStartsWith.Checked = False
            rbContains.Checked = False
            rbEndWith.Checked = False
            rbEqual.Checked = False
            rbGreatherThen.Checked = False
            rbSmallerThen.Checked = False
            rbGreaterOrEqual.Checked = False

        End If
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxCaseSensitive.CheckedChanged

    End Sub

    ''' <summary>
    ''' Returns True when the object must not be added, and False when it may be added. Nothing is
    ''' rejected. An empty grid (row 0 only) accepts anything. Types are matched by exact GetType,
    ''' so a subclass or any unlisted type returns True without a message.
    ''' </summary>
    Private Function CheckHierarchyInGrid(ByVal objectToCheck As Object) As Boolean

        If objectToCheck Is Nothing Then
            Return True
        End If

        If GridMembers.Rows.Count < 2 Then
            Return False
        End If

        Dim ElementToCheck As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy

        ' For a ListViewItem the hierarchy comes from its Tag, which must be an IHierarchy or
        ' Nothing; any other Tag throws on the cast.
        If objectToCheck.GetType Is GetType(ListViewItem) Then
            Dim myListViewItem As ListViewItem = CType(objectToCheck, ListViewItem)
            ElementToCheck = CType(myListViewItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)
        ElseIf objectToCheck.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
            ElementToCheck = CType(objectToCheck, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
        ElseIf objectToCheck.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Then
            ElementToCheck = CType(objectToCheck, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
        ElseIf objectToCheck.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember) Then
            ElementToCheck = CType(objectToCheck, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
        ElseIf objectToCheck.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet) Then
            ElementToCheck = CType(objectToCheck, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
        ElseIf objectToCheck.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember) Then
            ElementToCheck = CType(objectToCheck, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
        ElseIf objectToCheck.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember) Then
            ElementToCheck = CType(objectToCheck, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
        ElseIf objectToCheck.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember) Then
            ElementToCheck = CType(objectToCheck, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
        ElseIf objectToCheck.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel) Then
            ElementToCheck = CType(objectToCheck, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
        Else
            Return True
        End If

        ' Row 0 is skipped, and rows without UserData are ignored. Hierarchies are compared by
        ' UniqueName exactly, so case differences count as different hierarchies.
        For i As Integer = 1 To GridMembers.Rows.Count - 1
            If Not GridMembers.Rows(i).UserData Is Nothing Then
                ' For example, if row 2 holds a member of a hierarchy with unique name
                ' "[Time].[Calendar]", any new element whose Heirarchy has that same UniqueName is
                ' refused with this warning.
                If ElementToCheck.Heirarchy.UniqueName = CType(GridMembers.Rows(i).UserData, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy).Heirarchy.UniqueName Then

                    MessageBox.Show("Hierarchy:" & vbCrLf & vbCrLf & _
                                    "          " & ElementToCheck.Heirarchy.UniqueName & "          " & ElementToCheck.Heirarchy.Caption & vbCrLf & vbCrLf & _
                                    "already exists in list." & vbCrLf & _
                                    "You can add only one member from one hierarchy.", "CubePlayer", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Copies each item of the designer clipboard into GridMembers as a tuple member, skipping
    ''' duplicates of an already listed hierarchy and every element judged to be a set. Rows are
    ''' appended one by one, so a later clipboard item from the same hierarchy as an earlier one is
    ''' rejected by the duplicate check.
    ''' </summary>
    Private Sub ButtonAddFromClipboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAddFromClipboard.Click
        ' For these two functions the grid must already hold at least one data row besides row 0
        ' before clipboard items are accepted.
        If CPInnerFunction.FunctionName = "DDLevel" Or CPInnerFunction.FunctionName = "ParallelPeriods" Then
            If Me.GridMembers.Rows.Count < 2 Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0027_YOU_HAVE_TO_SELECT_LEVEL, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        Dim j As C1.Win.C1FlexGrid.C1FlexGrid = Me.GridMembers

        Try
            If DesignerClipbordListView.Items.Count > 0 Then

                For Each lvi As ListViewItem In DesignerClipbordListView.Items

                    ' A copy carrying Tag, Text and Name is built so the duplicate check can read
                    ' the hierarchy from its Tag.
                    Dim myI As New ListViewItem


                    myI.Tag = lvi.Tag
                    myI.Text = lvi.Text
                    myI.Name = lvi.Name

                    ' The duplicate check runs before the set checks, so a duplicated set element
                    ' shows only the hierarchy warning.
                    If CheckHierarchyInGrid(myI) Then Continue For


                    ' A CPMember is refused when its option is any of these seven set-producing
                    ' values; every other option passes on to the grid.
                    If myI.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember) Then
                        If CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = Server.CPMember.CPOption.AddCalculatedMember Or _
                                CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = Server.CPMember.CPOption.AllSiblingsMembers Or _
                                CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = Server.CPMember.CPOption.AllChildrenMembers Or _
                                CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = Server.CPMember.CPOption.CreatePropertyFilter Or _
                                CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = Server.CPMember.CPOption.CreateMemberFilter Or _
                                CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = Server.CPMember.CPOption.ItemPosition Or _
                                CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = Server.CPMember.CPOption.AllDescendantsMembers Then
                            MessageBox.Show("Clipboard element:" & vbCrLf & vbCrLf & _
                                            "          " & CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).Caption & vbCrLf & vbCrLf & _
                                            "is type of set and cannot be added to tuple members." & vbCrLf & vbCrLf & _
                                            "Trasnform this element to type of member (using for example Item(0) function).", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Continue For
                        End If
                    End If

                    ' AndAlso binds tighter than Or, and Count is either above or equal to zero,
                    ' so in effect any RangeMember whose DefaultAction is not NoAction is refused,
                    ' whatever its parallel period count.
                    If myI.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember) Then
                        If CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).CPParallelPeriods.Count > 0 AndAlso CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).DefaultAction <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod.CPOption.NoAction Or
                        CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).CPParallelPeriods.Count = 0 AndAlso CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).DefaultAction <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod.CPOption.NoAction Then
                            MessageBox.Show("Clipboard element:" & vbCrLf & vbCrLf & _
                                            "          " & CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).Caption & vbCrLf & vbCrLf & _
                                            "is type of set and cannot be added to tuple members." & vbCrLf & vbCrLf & _
                                            "Trasnform this element to type of member (using for example Item(0) function).", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Continue For
                        End If
                    End If

                    ' A TimeMember is refused when it has periods-to-dates together with parallel
                    ' periods or with an action other than NoAction, or when it has no
                    ' periods-to-dates and DefaultAction is NoAction. For example, zero
                    ' periods-to-dates with some other action is accepted.
                    If myI.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember) Then

                        If (CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember).CPPeriodsToDates.Count > 0 AndAlso CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember).CPParallelPeriods.Count > 0) Or _
                            (CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember).CPPeriodsToDates.Count > 0 AndAlso CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember).DefaultAction <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod.CPOption.NoAction) Or _
                            (CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember).CPPeriodsToDates.Count = 0 AndAlso CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember).DefaultAction = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod.CPOption.NoAction) Then

                            MessageBox.Show("Clipboard element:" & vbCrLf & vbCrLf & _
                                            "          " & CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember).Caption & vbCrLf & vbCrLf & _
                                            "is type of set and cannot be added to tuple members." & vbCrLf & vbCrLf & _
                                            "Trasnform this element to type of member (using for example Item(0) function).", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                            Continue For
                        End If
                    End If


                    ' Every CPLevel is refused, with no further condition.
                    If myI.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel) Then

                        MessageBox.Show("Clipboard element:" & vbCrLf & vbCrLf & _
                                        "          " & CType(myI.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel).Caption & vbCrLf & vbCrLf & _
                                        "is type of set and cannot be added to tuple members." & vbCrLf & vbCrLf & _
                                        "Trasnform this element to type of member (using for example Item(0) function).", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                        Continue For
                    End If

                    ' The grid is appended inside BeginUpdate/EndUpdate, so each row is added with
                    ' a single repaint.
                    j.BeginUpdate()
                    j.Rows.Count += 1
                    ' Column 0 holds the new row's index as its number, starting at 1; column 1
                    ' holds the caption of the original clipboard Tag.
                    j(j.Rows.Count - 1, 0) = j.Rows.Count - 1
                    j(j.Rows.Count - 1, 1) = ObjectCaption(lvi.Tag)
                    ' UserData stores the original Tag rather than the copy, which is what
                    ' CheckHierarchyInGrid reads for the next items.
                    Me.GridMembers.Rows(GridMembers.Rows.Count - 1).UserData = lvi.Tag
                    ' The last appended row becomes the current row. Any exception in the loop is
                    ' swallowed by the empty Catch below, and rows already appended stay in the
                    ' grid.
                    j.Row = j.Rows.Count - 1
                    j.EndUpdate()

                Next

            End If

        Catch ex As Exception
        End Try


    End Sub
End Class
End Namespace
