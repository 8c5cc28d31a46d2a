' Turns the items selected in the designer's list view into a new calculated query member on a
' left click. OnMenuCreateMember_New opens DialogMeasureCalculateSimple to collect operands, a
' formula, a format string and a solve order. It copies the operands into a detached list view,
' then picks a construction path from the exact type of the first operand's Tag, or from the
' selected item being a Measure. Each path yields a CPMember; on success the source items are
' unchecked and excluded, the new member is added and selected, and PropertyChanged is raised. The
' class-level strings MyMDXx, WithMDXx and OperatorMDX are reset and rebuilt on each call.
#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution

#End Region

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class QueryDesignerDataSource
        Inherits BaseToolBarListView


#Region "Methode click droit sur les Simples valeurs de type Mesure et Membre "

        '-------------------------------------------------------
        ' 2010.09.03
        ' pour gérer les deux MeasureSimpleControlClick
        ' créer les CPmembers en fonction de la listView des MeasureSimpleControl
        ' Date : 2010.04.07
        '-------------------------------------------------------
        Private Sub OnMenuCreateMember_New(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)


            ' Only the left mouse button starts the creation; other buttons leave the list and the
            ' shared MDX strings untouched.
            If e.Button <> Windows.Forms.MouseButtons.Left Then

                Exit Sub

            End If


            ' mvarSelectedItem is the item the action works on, and the Measure path casts it, so
            ' nothing is done without one.
            If mvarSelectedItem Is Nothing Then

                Exit Sub

            End If


            ' LvCheckHierarchies decides whether the whole current selection may be combined; if
            ' it returns False the user is warned and no dialog opens.
            If LvCheckHierarchies(Me.ListViewControl.SelectedItems) = False Then

                MessageBox.Show(String.Concat(My.Resources.CubePlayerLocalization.Z0052_HIERARCHY_RESTRICTION_0, ".", _
                                              vbCrLf, My.Resources.CubePlayerLocalization.Z0052_HIERARCHY_RESTRICTION_1, "."), _
                                "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Exit Sub

            End If


            ' These three MDX strings are class-level and are appended to further down, so they
            ' are cleared first; otherwise text from an earlier creation would end up in the new
            ' formula.
            MyMDXx = ""
            WithMDXx = ""
            OperatorMDX = ""

            Dim lListMember As New ListView
            Dim M1 As New ListViewItem
            Dim M2 As New ListViewItem
            ' lM1 and lM2 receive the dialog's operands as Object and are later cast to
            ' ListViewItem, so the dialog must return ListViewItem instances or Nothing.
            Dim lM1 As Object
            Dim lM2 As Object

            ' Operation code chosen in the dialog; ReturnCPmember receives it in string form, so a
            ' value of 3 is passed as "3".
            Dim lOperation As Integer = 0


            '------------------------------------------------------
            ' sauvegerder le CPMember moins CPMember mais ↓↓↓
            ' qui sert à faire un test avant l'operation GroupBy
            '------------------------------------------------------
            Dim lNewCPMember As CPMember = Nothing
            Dim lCPMember As CPMember = Nothing
            Dim CPmemberTest As CPMember = Nothing


            Dim lStringCaption As String = ""
            Dim lRangeStart As String = ""
            Dim lRangeEnd As String = ""


            Dim Members As String = ""


            Dim ClassMember As String = ""
            If IsAllMember Then
                ClassMember = ".AllMembers"
            Else
                ClassMember = ".Members"
            End If


            Dim lMemberListView As New ListView
            Dim lFormatString As String = ""

            Dim lSolverOrder As String = ""

            Dim lFormulaName As String = ""
            Dim lCaption As String = ""


            ' The sender must be exactly a ToolStripMenuItem: the types are compared with Is, so
            ' Nothing and any class derived from ToolStripMenuItem are both rejected.
            If sender Is Nothing Then
                Exit Sub
            End If

            If Not sender.GetType() Is GetType(ToolStripMenuItem) Then
                Exit Sub
            End If


            Dim lToolSripDropDownMenu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

            If lToolSripDropDownMenu Is Nothing Then
                Exit Sub
            End If


            ' MathCalculation selects the dialog mode: in Param mode the second operand is
            ' optional and the formula text is later stored on the member, while Choice mode
            ' requires both operands.
            Dim myOp As DialogMeasureCalculateSimple.OperatorEnum
            If MathCalculation Then
                myOp = DialogMeasureCalculateSimple.OperatorEnum.Param
            Else
                myOp = DialogMeasureCalculateSimple.OperatorEnum.Choice
            End If


            Dim Measure1 As QueryMeasure = Nothing

            Dim FormulaDefinition As String = ""
            Dim formulaUniqeName As String = ""

            Dim lmyCellDefinition As String = ""

            Try
                ' pass stays True unless the dialog is confirmed, and sends a cancelled dialog to
                ' FinishButton only after the dialog has been closed and disposed.
                Dim pass As Boolean = True

                ' The dialog gets the designer's list view and the name of the current DataType
                ' enum value, and is initialised with Measure1, which is still Nothing at this
                ' point.
                Dim _MeasureCalculateSimple As New DialogMeasureCalculateSimple(ListViewControl, CType(DataType, System.Enum).ToString, myOp)
                _MeasureCalculateSimple.ImageList16 = ImageList16
                _MeasureCalculateSimple.ImageList16Olap = ImageList16Olap
                _MeasureCalculateSimple.InitialiseControlState(Measure1)

                _MeasureCalculateSimple.ShowDialog()

                ' Every result is copied out before Close and Dispose below, because the dialog is
                ' not touched after that.
                If _MeasureCalculateSimple.DialogOk Then

                    FormulaDefinition = _MeasureCalculateSimple.Formula
                    formulaUniqeName = _MeasureCalculateSimple.MeasureName
                    lOperation = _MeasureCalculateSimple.Operation
                    lFormatString = _MeasureCalculateSimple.myFormatString
                    lSolverOrder = _MeasureCalculateSimple.mySolverOrder
                    lM1 = _MeasureCalculateSimple.M1
                    lM2 = _MeasureCalculateSimple.M2

                    pass = False

                End If

                Me.BringToFront()

                _MeasureCalculateSimple.Close()
                _MeasureCalculateSimple.Dispose()
                _MeasureCalculateSimple = Nothing

                If pass Then
                    GoTo FinishButton
                End If


                ' When a format string was returned and the parent form does not use cell
                ' properties yet, the user is asked to enable them; Yes turns on
                ' IsUseCell_Properties with the FORMAT_STRING, VALUE, FORMATTED_VALUE and
                ' CELL_ORDINAL flags, No leaves them unchanged and creation goes on.
                If lFormatString <> "" Then

                    If CPParentForm IsNot Nothing AndAlso Not CPParentForm.IsUseCell_Properties Then

                        If MessageBox.Show(String.Concat(My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER, ".", vbCrLf, _
                                                         My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER_1, vbCrLf, _
                                                         My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER_2, ".", vbCrLf, vbCrLf, _
                                                         My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER_3, "?"), _
                                                         "CubePlayer", _
                                                         MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                            Dim child As Form = FindForm()

                            ' The form seven Parent levels up must be a Form for this cast, or the
                            ' error is reported by the Catch below; if that ancestor is Nothing
                            ' the whole creation stops before any cell flag is set.
                            Dim lParentForm As Form = CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Form)

                            If lParentForm Is Nothing Then

                                Exit Sub

                            End If

                            CPParentForm.IsUseCell_Properties = True
                            CPParentForm.cell_FORMAT_STRING = True
                            CPParentForm.cell_VALUE = True
                            CPParentForm.cell_FORMATTED_VALUE = True
                            CPParentForm.cell_CELL_ORDINAL = True

                        End If


                    End If

                End If


                ' At least one operand is required: Param mode needs only the first, Choice mode
                ' needs both.
                If lM1 Is Nothing Then
                    GoTo FinishButton
                End If

                If myOp <> DialogMeasureCalculateSimple.OperatorEnum.Param Then

                    If lM2 Is Nothing Then
                        GoTo FinishButton
                    End If

                End If

                ' New items are built because a ListViewItem can belong to only one ListView at a
                ' time; copying Text and Tag puts the operands into the detached lMemberListView
                ' without taking them from the dialog's list.
                M1 = New ListViewItem
                M2 = New ListViewItem

                M1.Text = CType(lM1, ListViewItem).Text
                M1.Tag = CType(lM1, ListViewItem).Tag

                lMemberListView.Items.Add(M1)


                If myOp <> DialogMeasureCalculateSimple.OperatorEnum.Param Then

                    M2.Text = CType(lM2, ListViewItem).Text
                    M2.Tag = CType(lM2, ListViewItem).Tag

                    lMemberListView.Items.Add(M2)
                Else

                    ' In Param mode a second operand is kept only when it has a Tag, so
                    ' lMemberListView holds one or two items, and the Tag of item 0 decides the
                    ' branch below.
                    If Not lM2 Is Nothing Then
                        If Not CType(lM2, ListViewItem).Tag Is Nothing Then
                            M2.Text = CType(lM2, ListViewItem).Text
                            M2.Tag = CType(lM2, ListViewItem).Tag

                            lMemberListView.Items.Add(M2)
                        End If
                    End If

                End If


            Catch ex As Exception

                ' Any error while running the dialog or copying the operands is shown to the user
                ' and ends the method with no change to the list.
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                GoTo FinishButton

            End Try


            ' MyTest is always True, so each condition reads as a plain type test. Item 0 exists
            ' here because every path that did not add it already jumped to FinishButton. The
            ' tests run in order with exact type matches, so a CPMember operand wins even when
            ' mvarSelectedItem is a Measure.
            Dim MyTest As Boolean = True

            If MyTest = (lMemberListView.Items(0).Tag.GetType() Is GetType(CPMember)) Then

                ' 2010.01.22: pour mettre à jour les membres
                Try

                    lNewCPMember = CType(lMemberListView.Items(0).Tag, CPMember)

                    ' If mvarSelectedItem does not implement IHierarchy this cast throws, the
                    ' empty Catch swallows it and lCPMember stays Nothing, so the method ends at
                    ' FinishButton without changes.
                    Dim myCPobject As Object = CType(mvarSelectedItem, IHierarchy)

                    Dim memberIHierarchy As IHierarchy = Nothing

                    Dim MyItemsHasBeenCreated As Boolean = False

                    Dim myIhierarchy As IHierarchy = CType(myCPobject, IHierarchy)

                    ' ReturnCPmember rebuilds the member from all operands in lMemberListView, the
                    ' measure name, format string, solve order and operation; a Nothing result
                    ' ends the method without touching the list.
                    lNewCPMember = ReturnCPmember(lMemberListView, lNewCPMember, formulaUniqeName, lFormatString, lSolverOrder, lOperation.ToString)
                    lCPMember = lNewCPMember

                    If lCPMember Is Nothing Then
                        Exit Sub
                    End If

                Catch ex As Exception

                End Try


            ElseIf MyTest = (mvarSelectedItem.GetType() Is GetType(Measure)) Then


                ' 2010.01.22: pour mettre à jour les Mesures

                Try

                    ' This branch keys on mvarSelectedItem rather than on the operands: it builds
                    ' an MDX expression from the selected measure or measures and lets the user
                    ' complete it in DialogCalculatedMemberDesigner.
                    Dim Imeasure As Measure = CType(mvarSelectedItem, Measure)

                    ' The designer needs the hierarchy of mvarSelectedItem, so the Measure must
                    ' also implement IHierarchy; a failed cast is swallowed by the empty Catch and
                    ' nothing is created.
                    Dim myCPtag As Object = CType(mvarSelectedItem, IHierarchy)

                    Dim memberIHierarchy As IHierarchy = Nothing

                    Dim MyItemsHasBeenCreated As Boolean = False

                    Dim myIhierarchy As IHierarchy = CType(myCPtag, IHierarchy)


                    ' cette condition si plusieurs mesures sont sélectionnées

                    If Me.ListViewControl.SelectedItems.Count > 1 Then

                        ' With several measures selected, the three MDX strings are handed to
                        ' ReturnMDXmeasure, which assembles them from the whole selection.
                        ReturnMDXmeasure(WithMDXx,
                                         MyMDXx,
                                         OperatorMDX)

                    Else
                        ' c.a.d. une seule mesure

                        If Imeasure.IsItTuple Then
                            ' dans le cas d' un Tuple
                            MyMDXx += Imeasure.TupleMDX & " " & OperatorMDX
                        Else
                            ' dans le cas d' une simple mesure
                            MyMDXx += Imeasure.UniqueName & " " & OperatorMDX
                        End If


                        ' For a single measure MyMDXx has just received its TupleMDX or UniqueName
                        ' plus a space and OperatorMDX, e.g. "[Measures].[Sales] " while
                        ' OperatorMDX is still empty; the matching WITH expression, if not empty,
                        ' is appended with " |" as separator.
                        If Imeasure.IsItTuple Then
                            ' dans le cas d' un Tuple
                            If Imeasure.TupleWithMemberExpressionMDX <> "" Then
                                WithMDXx += Imeasure.TupleWithMemberExpressionMDX & " |"
                            End If
                        Else
                            ' dans le cas d' une simple mesure
                            If Imeasure.WithMemberExpression <> "" Then
                                WithMDXx += Imeasure.WithMemberExpression & " |"
                            End If
                        End If

                    End If

                    ' Pipe separators become line breaks, so "a|b" reaches the designer as two
                    ' lines.
                    MyMDXx = Replace(MyMDXx, "|", vbCrLf)


                    Dim lLCalculate As LocalCalculatedMember = Nothing


                    ' Default name of the new member: the hierarchy caption with every "||"
                    ' removed, wrapped in parentheses, so a caption "Sales||" gives
                    ' "(Sales).NewMember".
                    lFormulaName = "(" & Replace(CType(myIhierarchy, IBaseOlapElement).Caption, "||", "") & ").NewMember"

                    Dim myLocalCalculatedMember As New DialogCalculatedMemberDesigner(myIhierarchy.Heirarchy, lFormulaName, MyMDXx, "")
                    myLocalCalculatedMember.ImageList16 = ImageList16
                    myLocalCalculatedMember.ImageList16Olap = ImageList16Olap

                    myLocalCalculatedMember.InitialiseControlState()

                    ' The designer is owned by CPParentForm when there is one, otherwise by this
                    ' control, and that owner is brought back to the front after the dialog
                    ' closes.
                    If CPParentForm IsNot Nothing Then
                        myLocalCalculatedMember.ShowDialog(CPParentForm)
                        myLocalCalculatedMember.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        myLocalCalculatedMember.ShowDialog(Me)
                        myLocalCalculatedMember.SendToBack()
                        Me.BringToFront()
                    End If

                    If Not myLocalCalculatedMember Is Nothing Then

                        ' Only a confirmed designer yields a LocalCalculatedMember, and it is read
                        ' before the designer is disposed; without it the method ends.
                        If myLocalCalculatedMember.DialogOk Then
                            lLCalculate = myLocalCalculatedMember.LocalCalculatedMember
                        End If

                    End If

                    myLocalCalculatedMember.Close()
                    myLocalCalculatedMember.Dispose()
                    myLocalCalculatedMember = Nothing

                    If lLCalculate Is Nothing Then
                        Exit Sub
                    End If

                    ' The local calculated member is wrapped in a CPMember and passed through
                    ' CheckCPmember; a Nothing result ends the method.
                    lNewCPMember = CPMember.CreateCPMemberLCM(CType(lLCalculate, IHierarchy))


                    lCPMember = CheckCPmember(lNewCPMember)

                    If lCPMember Is Nothing Then
                        Exit Sub
                    End If

                Catch ex As Exception

                End Try


            ElseIf MyTest = (lMemberListView.Items(0).Tag.GetType() Is GetType(Member)) Then

                ' 2010.02.23: pour mettre à jour les  MemberSimpleControlClick

                ' 2010.23.02: pour Creer  CPMember à parir de MemberSimpleControlClick.mem 
                Try

                    Dim Imember As Member = CType(lMemberListView.Items(0).Tag, Member)

                    ' A plain Member operand is wrapped in a new CPMember with option All before
                    ' ReturnCPmember combines the operands.
                    lNewCPMember = New CPMember(Imember, True, True)
                    lNewCPMember.CPMemberOption = CPMember.CPOption.All


                    lNewCPMember = ReturnCPmember(lMemberListView, lNewCPMember, formulaUniqeName, lFormatString, lSolverOrder, lOperation.ToString)
                    lCPMember = lNewCPMember

                    If lCPMember Is Nothing Then
                        Exit Sub
                    End If

                Catch ex As Exception

                End Try


            ElseIf MyTest = (lMemberListView.Items(0).Tag.GetType() Is GetType(RangeMember)) Then


                ' 2010.02.23: pour mettre à jour les  MemberSimpleControlClick

                ' 2010.23.02: pour Creer  CPMember à parir de MemberSimpleControlClick.mem 

                Dim RangeMbr As RangeMember

                RangeMbr = CType(lMemberListView.Items(0).Tag, RangeMember)

                Try

                    ' Range operands get their CPMember from CreateCPRangeMember before the
                    ' operands are combined.
                    lNewCPMember = CPMember.CreateCPRangeMember(CType(RangeMbr, IHierarchy))

                    lNewCPMember = ReturnCPmember(lMemberListView, lNewCPMember, formulaUniqeName, lFormatString, lSolverOrder, lOperation.ToString)
                    lCPMember = lNewCPMember


                    If lCPMember Is Nothing Then
                        Exit Sub
                    End If

                Catch ex As Exception

                End Try


            ElseIf MyTest = (lMemberListView.Items(0).Tag.GetType() Is GetType(TimeMember)) Then


                ' 2010.02.23: pour mettre à jour les  MemberSimpleControlClick

                Dim TimeMbr As TimeMember

                TimeMbr = CType(lMemberListView.Items(0).Tag, TimeMember)

                Try

                    ' Time operands get their CPMember from CreateCPTimeMember before the operands
                    ' are combined.
                    lNewCPMember = CPMember.CreateCPTimeMember(CType(TimeMbr, IHierarchy))


                    lNewCPMember = ReturnCPmember(lMemberListView, lNewCPMember, formulaUniqeName, lFormatString, lSolverOrder, lOperation.ToString)
                    lCPMember = lNewCPMember


                    If lCPMember Is Nothing Then
                        Exit Sub
                    End If


                Catch ex As Exception

                End Try

            ElseIf MyTest = (lMemberListView.Items(0).Tag.GetType() Is GetType(Level)) Then


                ' 2010.02.23: pour mettre à jour les  MemberSimpleControlClick

                Try
                    Dim lLevel As Level = CType(lMemberListView.Items(0).Tag, Level)

                    ' A Level operand becomes a member through CreateLevel, which also receives
                    ' IsAllMember.
                    lNewCPMember = CPMember.CreateLevel(CType(lLevel, IHierarchy), IsAllMember)

                    lNewCPMember = ReturnCPmember(lMemberListView, lNewCPMember, formulaUniqeName, lFormatString, lSolverOrder, lOperation.ToString)
                    lCPMember = lNewCPMember


                    If lCPMember Is Nothing Then
                        Exit Sub
                    End If

                Catch ex As Exception

                End Try

            ElseIf MyTest = (lMemberListView.Items(0).Tag.GetType() Is GetType(CPLevel)) Then


                ' 2010.02.23: pour mettre à jour les  MemberSimpleControlClick

                Try

                    Dim lLevel As CPLevel = CType(lMemberListView.Items(0).Tag, CPLevel)

                    lNewCPMember = CPMember.CreateLevel(CType(lLevel, IHierarchy), IsAllMember)

                    lCPMember = lNewCPMember
                    lNewCPMember = ReturnCPmember(lMemberListView, lNewCPMember, formulaUniqeName, lFormatString, lSolverOrder, lOperation.ToString)
                    ' For CPLevel and LocalCalculatedMember operands the result of ReturnCPmember
                    ' also goes through CheckCPmember, and only that checked value is kept.
                    lCPMember = CheckCPmember(lNewCPMember)

                    If lCPMember Is Nothing Then
                        Exit Sub
                    End If

                Catch ex As Exception

                End Try

            ElseIf MyTest = (lMemberListView.Items(0).Tag.GetType() Is GetType(LocalCalculatedMember)) Then


                ' 2010.02.23: pour mettre à jour les  MemberSimpleControlClick

                Try

                    Dim lMbr As LocalCalculatedMember = CType(lMemberListView.Items(0).Tag, LocalCalculatedMember)

                    lNewCPMember = CPMember.CreateCPMemberLCM(CType(lMbr, IHierarchy))

                    lCPMember = lNewCPMember
                    lNewCPMember = ReturnCPmember(lMemberListView, lNewCPMember, formulaUniqeName, lFormatString, lSolverOrder, lOperation.ToString)
                    lCPMember = CheckCPmember(lNewCPMember)

                    If lCPMember Is Nothing Then
                        Exit Sub
                    End If

                Catch ex As Exception

                End Try

            ElseIf MyTest = (lMemberListView.Items(0).Tag.GetType() Is GetType(LocalCalculatedSet)) Then


                ' 2010.02.23: pour mettre à jour les  MemberSimpleControlClick

                Try

                    Dim lSet As LocalCalculatedSet = CType(lMemberListView.Items(0).Tag, LocalCalculatedSet)

                    ' A LocalCalculatedSet becomes a CPMember through CreateCPSet with IsAllMember
                    ' and Nothing as its third argument.
                    lNewCPMember = CPMember.CreateCPSet(CType(lSet, IHierarchy), IsAllMember, Nothing)

                    lNewCPMember = ReturnCPmember(lMemberListView, lNewCPMember, formulaUniqeName, lFormatString, lSolverOrder, lOperation.ToString)
                    lCPMember = lNewCPMember

                    If lCPMember Is Nothing Then
                        Exit Sub
                    End If


                Catch ex As Exception

                End Try

            End If


            ' In Param mode the formula text from the first dialog is stored on the member behind
            ' the prefix "6|||", so formula "[A]*2" gives "6|||[A]*2".
            If myOp = DialogMeasureCalculateSimple.OperatorEnum.Param AndAlso lCPMember IsNot Nothing Then
                lCPMember.MathOperationType = "6|||" + FormulaDefinition
            End If

            ' Reached with a member only when a branch succeeded; an exception swallowed in a
            ' branch leaves lCPMember Nothing and falls through to FinishButton.
            If lCPMember IsNot Nothing Then

                ' The flag is held only while the source items are unchecked and is reset right
                ' after the loop, so later check changes are handled as usual. As the flag keeps
                ' the check handler from clearing the items' IsIncluded, it is cleared here (the
                ' designer's file keeps it, so the items stay out of the query when reopened).
                BlocCheckedChange = True

                Dim item1 As ListViewItem

                For Each item1 In Me.ListViewControl.SelectedItems

                    item1.Checked = False
                    ' IsIncluded is set by late binding, so the Tag of every selected item must
                    ' expose a writable IsIncluded property, or this call fails at run time.
                    CallByName(item1.Tag, "IsIncluded", CallType.Let, False)

                Next

                BlocCheckedChange = False

                Dim Item As ListViewItem

                ' The image index depends on the member's dimension type: 53 when DimensionType is
                ' 1, otherwise 34.
                If lCPMember.Heirarchy.DimensionType = 1 Then
                    Item = AddListItem(lCPMember.Caption, CType(lCPMember, Object), 53)
                Else
                    Item = AddListItem(lCPMember.Caption, CType(lCPMember, Object), 34)
                End If

                Item.Tag = CType(lCPMember, Object)
                ListViewControl.Refresh()

                ' Listeners are told that the member set changed, with no extra value attached.
                RaiseEvent PropertyChanged(Me, PropertyEnum.Member, Nothing)

                ' A new item whose IndentCount is above -1 is selected by its index; otherwise
                ' ListViewSelectItem sets the selection.
                If Not Item Is Nothing Then
                    If Item.IndentCount > -1 Then
                        ListViewControl_Selection(Item.Index)
                    Else
                        ListViewSelectItem()
                    End If
                Else
                    ListViewSelectItem()
                End If
                ' Success leaves here, so the shared exit below is used only by the cancelled or
                ' failed paths.
                Exit Sub
            End If

' Common exit for a cancelled dialog, missing operands, an error in the first Try, or a branch
' that produced no member.
FinishButton:


            Exit Sub

        End Sub
        ' 2010.09.03
        Private Sub OnMenuCreateMeasure_New(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            ' As in OnMenuCreateMember_New, only the left mouse button is accepted.
            If e.Button <> Windows.Forms.MouseButtons.Left Then

                Exit Sub

            End If

        End Sub
#End Region

    End Class

End Namespace
