' Handles a mouse-up on the designer's parameter menu. It works out what kind of element is
' selected in the list, then passes a description of it to a dispatcher on the hosting form. The
' host form is reached by climbing a fixed chain of parent containers. Its dispatcher is looked up
' by name and called through reflection with nine positional arguments. The selection is
' classified from the selected list item's Tag or from the mvarSelectedItem field, which fills a
' container class, a container unique name and the hierarchy and dimension unique names. Some
' kinds are sent to edit handlers or answered with a message instead. The list's DataType then
' picks the axis string passed last.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports System.Reflection

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView


#Region "ContextMenu events (EXTERNAL)"
    ''' <summary>
    ''' Every path ends in one of three ways: an early Exit Sub (sometimes after a message or after
    ''' handing off to an edit handler), a jump to EndSelectCase followed by the dispatcher call, or
    ''' the catch block showing an exception's message.
    ''' </summary>
    Private Sub OnMenuParameter_External(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuDesignerParameter.MouseUp
        Dim iRet As Integer
        Dim FrmMain As Form = FindForm()
        Dim cpWin As Form


        ' The host is expected exactly seven containers above this control. The Nothing check
        ' below only covers a missing seventh parent. A missing intermediate parent, or a seventh
        ' ancestor that cannot be converted to Form, fails here, before the Try.
        cpWin = Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent

        If cpWin Is Nothing Then
            Exit Sub

        Else

            ' The dispatcher is found by name through reflection. If the host has no public method
            ' with that name, Method is Nothing, the Invoke below throws inside the Try, and the
            ' handler ends by showing the exception's message.
            Dim Method As MethodInfo = cpWin.GetType().GetMethod("DesignerIntelliSenseFormDispatcher")

            Dim elementIdentifier As String = ""
            Dim elementContainerIdentifier As String = ""
            ' "Member" with empty names is what reaches the dispatcher for a mathematical CPMember
            ' whose operation type starts with "7|||"; every other dispatching path overwrites
            ' these values.
            Dim elementContainerClass As String = "Member"
            Dim elementContentType As String = ""
            Dim elementContainerUniqueName As String = ""

            ' "ROW" is kept when DataType is none of column, filter or measure data.
            Dim iftype As String = "ROW"

            Dim AppliesToSimpleMeasure As String = ""
            Dim AppliesDimensionUniqueName As String = ""

            ' Multi-selection is refused before the Try, so the dispatcher receives at most one
            ' selected item.
            If ListViewControl.SelectedItems.Count > 1 Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0055_SELECT_ONLY_ONE_MEMBER & "." & vbNewLine & My.Resources.CubePlayerLocalization.Z0055_ALLOWED_ELEMENTS, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Try

                ' The Tag's runtime type is compared exactly, so a Tag whose type derives from
                ' CPMember does not take this branch and goes to the mvarSelectedItem path
                ' instead.
                If ListViewControl.SelectedItems.Count > 0 AndAlso ListViewControl.SelectedItems.Item(0).Tag IsNot Nothing AndAlso ListViewControl.SelectedItems.Item(0).Tag.GetType Is GetType(AdomdInterop.Server.CPMember) Then
                    If CType(ListViewControl.SelectedItems.Item(0).Tag, AdomdInterop.Server.CPMember).CPMemberOption = AdomdInterop.Server.CPMember.CPOption.cpMathematical Then
                        ' The MathOperationType prefix decides the route. "6|||" and any prefix
                        ' other than "7|||" open the member editor. "7|||" leaves the If and falls
                        ' through to EndSelectCase with the defaults.
                        If CType(ListViewControl.SelectedItems.Item(0).Tag, AdomdInterop.Server.CPMember).MathOperationType.StartsWith("6|||") Then
                            OnMenuEditMember_New(sender, e)
                            Exit Sub
                        ElseIf CType(ListViewControl.SelectedItems.Item(0).Tag, AdomdInterop.Server.CPMember).MathOperationType.StartsWith("7|||") Then
                            elementContainerUniqueName = ""


                        Else
                            OnMenuEditMember_New(sender, e)
                            Exit Sub
                        End If
                    ElseIf CType(ListViewControl.SelectedItems.Item(0).Tag, AdomdInterop.Server.CPMember).CPMemberOption = AdomdInterop.Server.CPMember.CPOption.cpDescendants Then
                        Dim mbmr As CPMember
                        Dim memb As Member
                        ' The descendants case reads mvarSelectedItem, not the Tag just tested. A
                        ' Member built from its DescendantLevel supplies the container name (its
                        ' level, or its hierarchy when the level is Nothing) and the hierarchy and
                        ' dimension names.
                        mbmr = mvarSelectedItem
                        If mbmr Is Nothing Then
                            Exit Sub
                        End If

                        If mbmr.DescendantLevel Is Nothing Then Exit Sub
                        memb = New Member(mbmr.DescendantLevel)
                        If memb Is Nothing Then Exit Sub
                        If memb.Level IsNot Nothing Then
                            elementContainerUniqueName = memb.Level.UniqueName
                        Else
                            elementContainerUniqueName = memb.Heirarchy.UniqueName
                        End If
                        elementContainerClass = "Member"

                        AppliesToSimpleMeasure = memb.Heirarchy.UniqueName
                        AppliesDimensionUniqueName = memb.Heirarchy.Dimension.UniqueName
                        GoTo EndSelectCase


                    Else

                        MessageBox.Show("Not implemented for this type of CPMember object. Will be soon.", "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                        Exit Sub
                    End If

                Else
                    ' If the event came from a toolbar menu item, it goes on to the
                    ' mvarSelectedItem checks. Otherwise, with no selection or an untagged one,
                    ' the class becomes "Cube", all names stay empty, and control jumps straight
                    ' to the dispatch.
                    If sender.GetType Is GetType(ToolStripMenuItem) Then
                        Dim tsiProp As ToolStripMenuItem = sender
                        If tsiProp Is Nothing Then
                            Exit Sub
                        End If
                    Else
                        If ListViewControl.SelectedItems.Count > 0 AndAlso ListViewControl.SelectedItems.Item(0).Tag IsNot Nothing Then
                        Else
                            elementContainerClass = "Cube"
                            GoTo EndSelectCase
                        End If
                    End If

                    If mvarSelectedItem Is Nothing Then
                        Exit Sub
                    End If

                    Try
                        ' The conversion works as a gate: a selected object that cannot be
                        ' converted to IHierarchy ends the handler without a message. The
                        ' "Hierarchy" class set here is replaced by every branch that later
                        ' reaches the dispatch.
                        Dim mvarhier As IHierarchy = mvarSelectedItem
                        elementContainerClass = "Hierarchy"
                    Catch ex As Exception
                        Exit Sub
                    End Try

                    ' Each branch compares the exact runtime type, so a type derived from one of
                    ' these classes matches none of them and reaches the final Else, which exits
                    ' silently.
                    If mvarSelectedItem.GetType Is GetType(Member) Then
                        Dim memb As Member = mvarSelectedItem
                        If memb Is Nothing Then Exit Sub
                        If memb.Level IsNot Nothing Then
                            elementContainerUniqueName = memb.Level.UniqueName
                        Else
                            elementContainerUniqueName = memb.Heirarchy.UniqueName
                        End If
                        elementContainerClass = "Member"

                        AppliesToSimpleMeasure = memb.Heirarchy.UniqueName
                        AppliesDimensionUniqueName = memb.Heirarchy.Dimension.UniqueName
                        GoTo EndSelectCase

                    ElseIf mvarSelectedItem.GetType Is GetType(TimeMember) Then
                        Dim mbmr As TimeMember = mvarSelectedItem
                        If mbmr Is Nothing Then
                            Exit Sub
                        End If
                        If mbmr.Level IsNot Nothing Then
                            elementContainerUniqueName = mbmr.Level.UniqueName
                        Else
                            elementContainerUniqueName = mbmr.Heirarchy.UniqueName
                        End If
                        elementContainerClass = "TimeMember"

                        AppliesToSimpleMeasure = mbmr.Heirarchy.UniqueName
                        AppliesDimensionUniqueName = mbmr.Heirarchy.Dimension.UniqueName
                        GoTo EndSelectCase
                    ElseIf mvarSelectedItem.GetType Is GetType(Measure) Then
                        Dim mbmr As Measure
                        mbmr = mvarSelectedItem
                        If mbmr Is Nothing Then
                            Exit Sub
                        End If

                        ' Simple calculated measures never reach the dispatcher.
                        ' MeasureTemplateType is compared as a string: "150" opens the simple
                        ' editor, "299" the math editor, and "300" or "310" the relative editor.
                        If mbmr.IsSimpleCalculation = "YES" Then

                            If (mbmr.MeasureTemplateType >= "300" OrElse mbmr.MeasureTemplateType = "299") = False Then

                                OnMenuEditSimpleMeasure(sender, e)
                            ElseIf mbmr.MeasureTemplateType = "299" Then
                                OnMenuEditMathMeasure(sender, e)
                            Else
                                OnMenuEditRelativeMeasure(sender, e)

                            End If
                            Exit Sub
                        End If


                        ' Tuple measures are edited in place. A non-Nothing result is added as a
                        ' new list item with image index 31, the list is refreshed and the
                        ' selection restored, and listRebind is raised so listeners rebuild. A
                        ' cancelled edit just exits.
                        If mbmr.IsItTuple Then

                            Dim mymeasure = EditMeasureTuple(mbmr)
                            If mymeasure IsNot Nothing Then
                                Dim li As ListViewItem = AddListItem(mymeasure.Caption, mymeasure, 31)
                                li.Tag = mymeasure
                                ListViewControl.Refresh()
                                ListViewSelectItem()
                                RaiseEvent PropertyChanged(Me, PropertyEnum.listRebind, Nothing)
                            Else
                                Exit Sub
                            End If


                            Exit Sub
                        End If


                        ' For plain measures the container name is the caption, not the unique
                        ' name, of the level or hierarchy. AppliesToSimpleMeasure carries the
                        ' matching unique name.
                        If mbmr.Level IsNot Nothing Then
                            elementContainerUniqueName = mbmr.Level.Caption
                            AppliesToSimpleMeasure = mbmr.Level.UniqueName
                        Else
                            elementContainerUniqueName = mbmr.Heirarchy.Caption
                            AppliesToSimpleMeasure = mbmr.Heirarchy.UniqueName
                        End If
                        elementContainerClass = "Measure"

                        AppliesDimensionUniqueName = mbmr.Heirarchy.Dimension.UniqueName
                        GoTo EndSelectCase
                    ElseIf mvarSelectedItem.GetType Is GetType(Level) Then
                        Dim mbmr As Level = mvarSelectedItem
                        If mbmr Is Nothing Then
                            Exit Sub
                        End If
                        elementContainerClass = "Level"
                        elementContainerUniqueName = mbmr.UniqueName
                        AppliesToSimpleMeasure = mbmr.Heirarchy.UniqueName
                        AppliesDimensionUniqueName = mbmr.Heirarchy.Dimension.UniqueName
                        GoTo EndSelectCase
                    ElseIf mvarSelectedItem.GetType Is GetType(CPLevel) Then
                        Dim mbmr As CPLevel = mvarSelectedItem
                        If mbmr Is Nothing Then
                            Exit Sub
                        End If
                        elementContainerClass = "CPLevel"
                        ' A CPLevel names its container through the Level it wraps, not through
                        ' itself.
                        elementContainerUniqueName = mbmr.Level.UniqueName
                        AppliesToSimpleMeasure = mbmr.Heirarchy.UniqueName
                        AppliesDimensionUniqueName = mbmr.Heirarchy.Dimension.UniqueName
                        GoTo EndSelectCase
                    ElseIf mvarSelectedItem.GetType Is GetType(CPMember) Then
                        Dim mbmr As CPMember
                        Dim memb As Member
                        mbmr = mvarSelectedItem
                        If mbmr Is Nothing Then
                            Exit Sub
                        End If
                        ' Walks up the ParentCPMember chain until it finds a CPMember whose Parent
                        ' is exactly a Member, or the chain ends. For example, a calculated member
                        ' nested two deep under a real member stops at the outer CPMember, and
                        ' that Member's level becomes the container name.
                        While mbmr.Parent IsNot Nothing
                            If mbmr.Parent.GetType Is GetType(Member) Then
                                memb = mbmr.Parent
                                Exit While
                            End If
                            If mbmr.ParentCPMember Is Nothing Then Exit While
                            mbmr = mbmr.ParentCPMember
                        End While
                        ' Reaching the top of the chain with no Parent at all means there is no
                        ' real member to anchor the parameter, so the user is told and nothing is
                        ' dispatched.
                        If mbmr.Parent Is Nothing Then

                            MessageBox.Show("Not implemented for this type of CPMember object. Will be soon.", "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                            Exit Sub
                        End If
                        elementContainerClass = "CPMember"
                        elementContainerUniqueName = mbmr.Parent.Level.UniqueName
                        AppliesToSimpleMeasure = mbmr.Heirarchy.UniqueName
                        AppliesDimensionUniqueName = mbmr.Heirarchy.Dimension.UniqueName
                        GoTo EndSelectCase

                    ElseIf mvarSelectedItem.GetType Is GetType(Heirarchy) Then
                        MessageBox.Show("Not implemented for Hierarchy object. Will be soon.", "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                        Exit Sub

                    ElseIf mvarSelectedItem.GetType Is GetType(Dimension) Then
                        MessageBox.Show("Not implemente for Dimension object. Will be soon.", "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                        Exit Sub

                    ElseIf mvarSelectedItem.GetType Is GetType(RangeMember) Then
                        Dim mbmr As RangeMember = mvarSelectedItem
                        If mbmr Is Nothing Then Exit Sub
                        If mbmr.Level IsNot Nothing Then
                            elementContainerUniqueName = mbmr.Level.UniqueName
                        Else
                            elementContainerUniqueName = mbmr.Heirarchy.UniqueName
                        End If


                        ' For range members, a modal option dialog decides whether the range start
                        ' or end is meant. It is owned by CPParentForm when that is set, otherwise
                        ' by this control, and the owner is brought back to the front afterward.
                        Dim retOK As Boolean = False
                        Dim DialogType As FormMemberDialogsOption
                        DialogType = New FormMemberDialogsOption("range_member", "")
                        DialogType.ImageList16 = ImageList16
                        DialogType.ImageList16Olap = ImageList16Olap
                        DialogType.SetButtonIcons()

                        If Not CPParentForm Is Nothing Then
                            DialogType.ShowDialog(CPParentForm)

                            DialogType.SendToBack()
                            CPParentForm.BringToFront()
                        Else
                            DialogType.ShowDialog(Me)

                            DialogType.SendToBack()
                            Me.BringToFront()
                        End If

                        ' On OK, the dialog's MDXeditor and Math flags are stored in the
                        ' MDXCalculation and MathCalculation fields, which outlive this call.
                        ' Cancel leaves both fields as they were and exits below.
                        If DialogType.DialogOk Then retOK = True : MDXCalculation = DialogType.MDXeditor : MathCalculation = DialogType.Math

                        ' The dialog is closed and disposed whether or not OK was chosen, so
                        ' nothing reads its properties after this point.
                        DialogType.Close()
                        DialogType.Dispose()
                        DialogType = Nothing

                        If retOK = False Then Exit Sub

                        ' MathCalculation true selects the range start and false the range end;
                        ' this is the only branch whose class depends on user input.
                        If MathCalculation Then
                            elementContainerClass = "RangeMemberStart"
                        Else
                            elementContainerClass = "RangeMemberEnd"
                        End If
                        AppliesToSimpleMeasure = mbmr.Heirarchy.UniqueName
                        AppliesDimensionUniqueName = mbmr.Heirarchy.Dimension.UniqueName
                        GoTo EndSelectCase

                    Else
                        Exit Sub
                    End If
                End If

EndSelectCase:

                ' The list's DataType decides the axis string. Column, filter and measure lists
                ' replace the "ROW" default.
                Select Case DataType
                    Case DataTypeEnum.ColumnData
                        iftype = "COLUMN"
                    Case DataTypeEnum.FilterData
                        iftype = "FILTER"
                    Case DataTypeEnum.MeasureData
                        iftype = "MEASURE"
                End Select
                ' The dispatcher must accept these nine arguments in this order. The mouse
                ' position is in screen coordinates. The selected ListViewItem is passed, or
                ' Nothing when nothing is selected (only on the "Cube" path).
                Method.Invoke(cpWin, New Object() {sender, EventArgs.Empty, _
                                                   If(ListViewControl.SelectedItems.Count > 0, ListViewControl.SelectedItems.Item(0), Nothing), _
                                                   System.Windows.Forms.Control.MousePosition, _
                                                   elementContainerClass, _
                                                   elementContainerUniqueName, _
                                                   AppliesToSimpleMeasure, _
                                                   AppliesDimensionUniqueName, _
                                                   iftype})

            Catch ex As Exception
                ' Any exception from the classification or the call lands here, including a failed
                ' conversion or a Nothing hierarchy. An exception thrown inside the dispatcher
                ' arrives wrapped by Invoke in a TargetInvocationException, so the message shown
                ' is the wrapper's.
                MessageBox.Show(ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)


            End Try

        End If
    End Sub
#End Region

End Class

End Namespace
