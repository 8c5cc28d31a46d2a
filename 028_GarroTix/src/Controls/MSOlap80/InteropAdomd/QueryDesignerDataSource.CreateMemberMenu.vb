' Turns the item or items selected in the query designer's list view into a calculated member and
' adds it back to the list when the Create menu gets a mouse-up. The selection may first pass an
' option dialog that hands simple or math calculations to OnMenuCreateMember_New. Otherwise a
' multi-selection goes through an operator dialog, and then one type-specific case fills the
' class-level MyMDXx and WithMDXx with a starting MDX expression and opens
' DialogCalculatedMemberDesigner. When the designer is confirmed, CheckCPmember yields a CPMember
' that gets the user's caption, expression, format string and solve order. It can switch the
' parent form to cell properties, is added as a tagged list item, and PropertyChanged is raised.
' Cancelling any of the three dialogs ends the handler without touching the list.
#Region "Imports"

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Imports GarroTix.Forms

Imports GarroTix.Connectors.Common.Definitions.Constants

#End Region 'Imports

#Region "Member Creation"

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class QueryDesignerDataSource
        Inherits AdomdControlBase.BaseToolBarListView

#Region "Context menu - Create members"

        ''' <summary>
        ''' This code handles the Create Member context menu on left mouse click.
        ''' </summary>
        Private Shadows Sub OnMenuCreateMember(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuCreate.MouseUp
            If False Then
                'this code calls new local calc members dialog
                OnMenuEditMember_New(sender, e)
            Else
                'member format string
                Dim MojFormatstring As String = ""
                'solve order
                Dim MojSolveOrder As Integer = 0

                ' Every later step reads mvarSelectedItem, so with nothing selected there is no
                ' item to base a member on and the handler stops.
                If mvarSelectedItem Is Nothing Then Exit Sub

                ' The choice dialog is offered only when all of these hold: not called from the
                ' aggregate menu, fewer than three list items selected, the item is not a Level or
                ' CPLevel, and it is not a CPMember with any of the listed options. When the
                ' condition fails, no dialog appears and control goes straight to the MDX designer
                ' path below.
                If Not isCallFromMenuAggregate _
                AndAlso mvarSelectedItem IsNot Nothing _
                AndAlso Not ListViewControl.SelectedItems Is Nothing _
                AndAlso Not ListViewControl.SelectedItems.Count >= 3 _
                AndAlso Not mvarSelectedItem.GetType() Is GetType(Level) _
                AndAlso Not mvarSelectedItem.GetType() Is GetType(CPLevel) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.Math) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.TupleFormulaSimple) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.TupleFormulaMDX) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.RangeMember) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.BoolFormulaSimple) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.BoolFormulaMDX) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.CaseFormulaMDX) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.BoolFormulaMDX) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.CalculatedSet) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.ParallelPeriodFilter) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.CaseFormulaSimple) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.MathFormulaMDX) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.MathFormulaSimple) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.LocalMember) _
                AndAlso Not (mvarSelectedItem.GetType() Is GetType(CPMember) AndAlso _
                                CType(mvarSelectedItem, CPMember).CPMemberOption = CPMember.CPOption.LocalSet) Then
                    ' These class-level flags are cleared before the dialog because they are
                    ' written only when the dialog returns OK. A cancel or an earlier run
                    ' therefore leaves no stale choice behind.
                    MathCalculation = False
                    SimpleCalculation = False

                    MDXCalculation = False

                    Dim FlagOK As Boolean = False

                    ' The option dialog lets the user pick between the MDX editor and the simple
                    ' or math designers, using this control's icon lists for its buttons.
                    Dim FormMemberDialogs As FormMemberDialogsOption = New FormMemberDialogsOption("", "")
                    FormMemberDialogs.ImageList16 = ImageList16
                    FormMemberDialogs.ImageList16Olap = ImageList16Olap

                    FormMemberDialogs.SetButtonIcons()

                    ' The modal dialog is owned by CPParentForm when one is set, otherwise by this
                    ' control. After it returns, the owner is brought back to the front.
                    If Not CPParentForm Is Nothing Then
                        FormMemberDialogs.ShowDialog(CPParentForm)
                        FormMemberDialogs.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        FormMemberDialogs.ShowDialog(Me)
                        FormMemberDialogs.SendToBack()
                        Me.BringToFront()
                    End If
                    ' The three choices are copied only on OK, and they are read before Close and
                    ' Dispose below.
                    If FormMemberDialogs.DialogOk Then
                        FlagOK = True

                        MDXCalculation = FormMemberDialogs.MDXeditor
                        SimpleCalculation = FormMemberDialogs.Simple
                        MathCalculation = FormMemberDialogs.Math
                    End If
                    FormMemberDialogs.Close()
                    FormMemberDialogs.Dispose()
                    FormMemberDialogs = Nothing

                    ' A cancelled choice dialog ends the handler with nothing created.
                    If Not FlagOK Then Exit Sub
                    ' Simple and math calculations are built by OnMenuCreateMember_New instead. An
                    ' OK that sets neither flag continues into the MDX path below.
                    If MathCalculation Or SimpleCalculation Then
                        OnMenuCreateMember_New(sender, e)
                        Exit Sub
                    End If
                End If

                ' This check comes after the choice dialog, so a right-click on an eligible item
                ' still shows that dialog. If the MDX editor is then chosen, the handler stops
                ' here.
                If Not e.Button = MouseButtons.Left Then Exit Sub

                ' These class-level strings are shared by the cases below and by the ReturnMDX
                ' builders. They are reset so that the single-measure case, which appends to
                ' MyMDXx and WithMDXx, starts from empty text.
                MyMDXx = ""
                WithMDXx = ""
                OperatorMDX = ""

                Dim SelectedCPMember As CPMember = Nothing
                Dim CPmemb As CPMember = Nothing
                Dim LCM As LocalCalculatedMember = Nothing

                ' CPmemberName is the proposed name handed to the designer. member_and, member_end
                ' and memUN stay empty unless the operator dialog below fills them.
                Dim CPmemberName As String = ""
                Dim member_and As String = ""
                Dim member_end As String = ""

                Dim memUN As String = ""
                Dim AllMemberOption As String = ""
                ' The suffix is used only by the Level case. For example, a level unique name
                ' followed by ".Members" or ".AllMembers" becomes the set inside Aggregate.
                If Me.IsAllMember Then
                    AllMemberOption = ".AllMembers"
                Else
                    AllMemberOption = ".Members"
                End If

                'ako je selektovano vise elemenata
                If ListViewControl.SelectedItems.Count > 1 Then
                    Dim FlagOK As Boolean = False
                    ' The operator dialog supplies the function name (MojMemberName) and a format
                    ' text (MojFormat). Both are read only when it returns OK.
                    Dim FormSelectOperator As FormSelectOperator_New = New FormSelectOperator_New("", "")
                    FormSelectOperator.ImageList16 = ImageList16
                    FormSelectOperator.ImageList16Olap = ImageList16Olap

                    FormSelectOperator.SetButtonIcons()

                    ' The dialog is owned by the same window as the choice dialog, and the owner
                    ' is brought back to the front afterwards.
                    If CPParentForm IsNot Nothing Then
                        FormSelectOperator.ShowDialog(CPParentForm)
                        FormSelectOperator.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        FormSelectOperator.ShowDialog(Me)
                        FormSelectOperator.SendToBack()
                        Me.BringToFront()
                    End If
                    If FormSelectOperator.DialogOk Then
                        FlagOK = True

                        ' A non-empty operator name gets member_end set to a line break plus ")"
                        ' to close its call. An empty name leaves both pieces empty.
                        member_and = FormSelectOperator.MojMemberName
                        If member_and <> "" Then member_end = vbCrLf + ")"
                        ' A name starting with "Aggre" also gets "{|" appended, and member_end
                        ' becomes "|}" + CRLF + ")". The combined items are therefore enclosed in
                        ' set braces, with the pipes serving as the line-break markers that each
                        ' case later replaces.
                        If member_and.StartsWith("Aggre") Then
                            member_and = member_and & "{|"
                            member_end = "|}" + member_end
                        End If

                        ' memUN carries MojFormat to the measure builder. For a single selection
                        ' it stays empty, so a lone measure gets only a trailing space after its
                        ' name.
                        memUN = FormSelectOperator.MojFormat
                    End If
                    FormSelectOperator.Close()
                    FormSelectOperator.Dispose()
                    FormSelectOperator = Nothing

                    ' Cancelling the operator dialog ends the handler before any expression is
                    ' built.
                    If Not FlagOK Then Exit Sub
                End If

                ' The loop runs exactly once. It exists so that Continue For inside a case can
                ' leave the Select and jump to the code after the loop, where a CPmemb that is
                ' still Nothing means nothing is added.
                For c As Integer = 0 To 0
                    ' Cases are tested top to bottom and only the first TypeOf match runs. An
                    ' object matching more than one type takes the earlier case.
                    Select Case True

                        Case TypeOf mvarSelectedItem Is CPMember
                            Try
                                '' uzima member iz tag-a (kliknuti)
                                SelectedCPMember = mvarSelectedItem

                                ' h and lvlu are the same selected object seen as an IHierarchy.
                                ' Its UniqueName, Caption, WithMemberExpression and Heirarchy feed
                                ' the expression, the proposed name and the designer.
                                Dim h As IHierarchy = mvarSelectedItem
                                Dim mdx_string As String = ""
                                Dim eliminate_MyMDX As Boolean = False
                                Dim lvlu As IHierarchy = h

                                ' Several selected items are combined by ReturnMDXmember with the
                                ' operator pieces. A single item is wrapped as "Aggregate" CRLF
                                ' "(" CRLF uniqueName CRLF ")", and any WITH expression it carries
                                ' is kept in WithMDXx.
                                If ListViewControl.SelectedItems.Count > 1 Then
                                    ReturnMDXmember(member_and, member_end, memUN)
                                Else
                                    MyMDXx = "Aggregate" + vbCrLf + "(" + vbCrLf + lvlu.UniqueName + vbCrLf + ")"
                                    If Not lvlu.WithMemberExpression = "" Then
                                        WithMDXx = lvlu.WithMemberExpression

                                    End If
                                End If
                                ' Pipe characters in the built expression are the line-break
                                ' markers. Here they become CRLF before the designer shows the
                                ' text.
                                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                                LCM = Nothing
                                ' Only doubled pipes are dropped from the caption. For example, a
                                ' caption "North||" gives "(North).NewMember", while a single "|"
                                ' would remain.
                                CPmemberName = "(" + Replace(lvlu.Caption, "||", "") + ").NewMember"

                                ' The designer receives the hierarchy, the proposed name and the
                                ' starting expression. Its icon lists must be set before
                                ' InitialiseControlState.
                                Dim f As DialogCalculatedMemberDesigner = New DialogCalculatedMemberDesigner(lvlu.Heirarchy, CPmemberName, MyMDXx)
                                f.ImageList16 = ImageList16
                                f.ImageList16Olap = ImageList16Olap
                                f.InitialiseControlState()
                                If Not CPParentForm Is Nothing Then
                                    f.ShowDialog(CPParentForm)
                                    f.SendToBack()
                                    CPParentForm.BringToFront()
                                Else
                                    f.ShowDialog(Me)
                                    f.SendToBack()
                                    Me.BringToFront()
                                End If
                                ' The designer's member, format string and solve order are taken
                                ' only on OK. A cancel leaves LCM as Nothing.
                                If Not f Is Nothing AndAlso f.DialogOk Then
                                    LCM = f.LocalCalculatedMember
                                    MojFormatstring = f.Formatstring
                                    MojSolveOrder = f.SolveOrder
                                End If
                                f.Close()
                                f.Dispose()
                                f = Nothing

                                ' With no designer result, Continue For ends the single loop pass
                                ' and the handler finishes without adding anything.
                                If LCM Is Nothing Then Continue For


                                ' CheckCPmember maps the selected CPMember to the CPmemb that is
                                ' finished after the loop. A Nothing result ends the pass the same
                                ' way a cancel does.
                                CPmemb = CheckCPmember(SelectedCPMember)
                                If CPmemb Is Nothing Then Continue For

                            Catch ex As Exception
                            End Try
                        ' A measure is not wrapped in Aggregate. Its own unique name, or TupleMDX
                        ' for a tuple measure, becomes the expression, followed by a space and
                        ' memUN.
                        Case TypeOf mvarSelectedItem Is Measure
                            Try
                                ' uzima member iz tag-a (kliknuti)
                                Dim MojeMjere As Measure = mvarSelectedItem

                                Dim h As IHierarchy = mvarSelectedItem
                                Dim mdx_string As String = ""
                                Dim eliminate_MyMDX As Boolean = False
                                Dim lvlu As IHierarchy = h

                                ' Multi-selected measures are combined by ReturnMDXmeasure rather
                                ' than ReturnMDXmember.
                                If ListViewControl.SelectedItems.Count > 1 Then
                                    ReturnMDXmeasure(member_and, member_end, memUN)
                                Else
                                    If MojeMjere.IsItTuple Then
                                        MyMDXx = MyMDXx & MojeMjere.TupleMDX & " " & memUN
                                    Else
                                        MyMDXx = MyMDXx & MojeMjere.UniqueName & " " _
                                                    & memUN
                                    End If
                                    ' The WITH text comes from TupleWithMemberExpressionMDX for
                                    ' tuples and from WithMemberExpression otherwise. Each piece
                                    ' is appended with a trailing " |" as a separator, and
                                    ' WithMDXx is not passed through the pipe replacement.
                                    If MojeMjere.IsItTuple Then
                                        If Not MojeMjere.TupleWithMemberExpressionMDX = "" Then
                                            WithMDXx &= MojeMjere.TupleWithMemberExpressionMDX & " |"
                                        End If
                                    Else
                                        If Not MojeMjere.WithMemberExpression = "" Then
                                            WithMDXx &= MojeMjere.WithMemberExpression & " |"
                                        End If
                                    End If
                                End If
                                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                                LCM = Nothing
                                CPmemberName = "(" + Replace(lvlu.Caption, "||", "") + ").NewMember"

                                Dim f As DialogCalculatedMemberDesigner = New DialogCalculatedMemberDesigner(lvlu.Heirarchy, CPmemberName, MyMDXx)
                                f.ImageList16 = ImageList16
                                f.ImageList16Olap = ImageList16Olap
                                f.InitialiseControlState()
                                If Not CPParentForm Is Nothing Then
                                    f.ShowDialog(CPParentForm)
                                    f.SendToBack()
                                    CPParentForm.BringToFront()
                                Else
                                    f.ShowDialog(Me)
                                    f.SendToBack()
                                    Me.BringToFront()
                                End If
                                If Not f Is Nothing AndAlso f.DialogOk Then
                                    LCM = f.LocalCalculatedMember
                                    MojFormatstring = f.Formatstring
                                    MojSolveOrder = f.SolveOrder
                                End If
                                f.Close()
                                f.Dispose()
                                f = Nothing

                                If LCM Is Nothing Then Continue For


                                CPmemb = CheckCPmember(SelectedCPMember)
                                If CPmemb Is Nothing Then Continue For
                            Catch ex As Exception
                            End Try

                        ' A plain server member has no CPMember yet, so a new one is wrapped
                        ' around it for CheckCPmember to work on.
                        Case TypeOf mvarSelectedItem Is Member
                            Try
                                ''Create CPMember all necesary fields
                                ''when OK, use CPMember as tag

                                Dim mem As Member = mvarSelectedItem

                                SelectedCPMember = New CPMember(mem)

                                Dim h As IHierarchy = mvarSelectedItem
                                Dim mdx_string As String = ""
                                Dim eliminate_MyMDX As Boolean = False
                                Dim lvlu As IHierarchy = h

                                If ListViewControl.SelectedItems.Count > 1 Then
                                    ReturnMDXmember(member_and, member_end, memUN)
                                Else
                                    MyMDXx = "Aggregate" + vbCrLf + "(" + vbCrLf + lvlu.UniqueName + vbCrLf + ")"
                                End If
                                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                                LCM = Nothing
                                CPmemberName = "(" + Replace(lvlu.Caption, "||", "") + ").NewMember"

                                ' This case is the only one that also hands WithMDXx to the
                                ' designer's constructor.
                                Dim f As DialogCalculatedMemberDesigner = New DialogCalculatedMemberDesigner(lvlu.Heirarchy, CPmemberName, MyMDXx, WithMDXx)
                                f.ImageList16 = ImageList16
                                f.ImageList16Olap = ImageList16Olap
                                f.InitialiseControlState()
                                If Not CPParentForm Is Nothing Then
                                    f.ShowDialog(CPParentForm)
                                    f.SendToBack()
                                    CPParentForm.BringToFront()
                                Else
                                    f.ShowDialog(Me)
                                    f.SendToBack()
                                    Me.BringToFront()
                                End If
                                If Not f Is Nothing AndAlso f.DialogOk Then
                                    LCM = f.LocalCalculatedMember
                                    MojFormatstring = f.Formatstring
                                    MojSolveOrder = f.SolveOrder
                                End If
                                f.Close()
                                f.Dispose()
                                f = Nothing

                                If LCM Is Nothing Then Continue For


                                CPmemb = CheckCPmember(SelectedCPMember)
                                If CPmemb Is Nothing Then Continue For
                            Catch ex As Exception
                            End Try

                        ' A range member is first turned into a CPMember by CreateCPRangeMember.
                        ' The cast sits outside the Try, and the TypeOf test above guarantees it
                        ' succeeds.
                        Case TypeOf mvarSelectedItem Is RangeMember
                            Dim RangM As RangeMember = mvarSelectedItem
                            Try
                                SelectedCPMember = CPMember.CreateCPRangeMember(RangM)

                                Dim h As IHierarchy = mvarSelectedItem
                                Dim mdx_string As String = ""
                                Dim eliminate_MyMDX As Boolean = False
                                Dim lvlu As IHierarchy = h

                                If ListViewControl.SelectedItems.Count > 1 Then
                                    ReturnMDXmember(member_and, member_end, memUN)
                                Else
                                    ' The Aggregate wrapper and the WITH text come from the
                                    ' created CPMember, not from the range member. WithMDXx is
                                    ' copied only when the range member's own WithMemberExpression
                                    ' is non-empty.
                                    MyMDXx = "Aggregate" + vbCrLf + "(" + vbCrLf + SelectedCPMember.UniqueName + vbCrLf + ")"
                                    If Not lvlu.WithMemberExpression = "" Then
                                        WithMDXx = SelectedCPMember.WithMemberExpression
                                    End If
                                End If
                                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                                LCM = Nothing

                                ' The proposed name is "(caption).NewMember" with doubled pipes
                                ' removed, built from the range member's caption.
                                If RangM.DefaultAction = CPParallelPeriod.CPOption.FromStringExpression Then
                                    CPmemberName = "(" + Replace(RangM.Caption, "||", "") + ").NewMember"
                                Else
                                    CPmemberName = "(" + Replace(RangM.Caption, "||", "") + ").NewMember"
                                End If
                                Dim f As DialogCalculatedMemberDesigner = New DialogCalculatedMemberDesigner(lvlu.Heirarchy, CPmemberName, MyMDXx)
                                f.ImageList16 = ImageList16
                                f.ImageList16Olap = ImageList16Olap
                                f.InitialiseControlState()
                                If Not CPParentForm Is Nothing Then
                                    f.ShowDialog(CPParentForm)
                                    f.SendToBack()
                                    CPParentForm.BringToFront()
                                Else
                                    f.ShowDialog(Me)
                                    f.SendToBack()
                                    Me.BringToFront()
                                End If
                                If Not f Is Nothing AndAlso f.DialogOk Then
                                    LCM = f.LocalCalculatedMember
                                    MojFormatstring = f.Formatstring
                                    MojSolveOrder = f.SolveOrder
                                End If
                                f.Close()
                                f.Dispose()
                                f = Nothing

                                If LCM Is Nothing Then Continue For


                                CPmemb = CheckCPmember(SelectedCPMember)
                                If CPmemb Is Nothing Then Continue For
                            Catch ex As Exception
                            End Try

                        ' A time member follows the same steps as a range member, using
                        ' CreateCPTimeMember for the CPMember.
                        Case TypeOf mvarSelectedItem Is TimeMember
                            Dim RangM As TimeMember = mvarSelectedItem
                            Try
                                SelectedCPMember = CPMember.CreateCPTimeMember(RangM)

                                Dim h As IHierarchy = mvarSelectedItem
                                Dim mdx_string As String = ""
                                Dim eliminate_MyMDX As Boolean = False
                                Dim lvlu As IHierarchy = h

                                If ListViewControl.SelectedItems.Count > 1 Then
                                    ReturnMDXmember(member_and, member_end, memUN)
                                Else
                                    ' As with ranges, the created CPMember supplies the unique
                                    ' name and the WITH text, and the time member's own
                                    ' WithMemberExpression decides whether WITH text is copied.
                                    MyMDXx = "Aggregate" + vbCrLf + "(" + vbCrLf + SelectedCPMember.UniqueName + vbCrLf + ")"
                                    If Not lvlu.WithMemberExpression = "" Then
                                        WithMDXx = SelectedCPMember.WithMemberExpression
                                    End If
                                End If
                                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                                LCM = Nothing

                                If RangM.DefaultAction = CPParallelPeriod.CPOption.FromStringExpression Then
                                    CPmemberName = "(" + Replace(RangM.Caption, "||", "") + ").NewMember"
                                Else
                                    CPmemberName = "(" + Replace(RangM.Caption, "||", "") + ").NewMember"
                                End If
                                Dim f As DialogCalculatedMemberDesigner = New DialogCalculatedMemberDesigner(lvlu.Heirarchy, CPmemberName, MyMDXx)
                                f.ImageList16 = ImageList16
                                f.ImageList16Olap = ImageList16Olap
                                f.InitialiseControlState()
                                If Not CPParentForm Is Nothing Then
                                    f.ShowDialog(CPParentForm)
                                    f.SendToBack()
                                    CPParentForm.BringToFront()
                                Else
                                    f.ShowDialog(Me)
                                    f.SendToBack()
                                    Me.BringToFront()
                                End If
                                If Not f Is Nothing AndAlso f.DialogOk Then
                                    LCM = f.LocalCalculatedMember
                                    MojFormatstring = f.Formatstring
                                    MojSolveOrder = f.SolveOrder
                                End If
                                f.Close()
                                f.Dispose()
                                f = Nothing

                                If LCM Is Nothing Then Continue For


                                CPmemb = CheckCPmember(SelectedCPMember)
                                If CPmemb Is Nothing Then Continue For
                            Catch ex As Exception
                            End Try
                        ' Levels never pass the choice dialog gate, so they always arrive here for
                        ' the MDX designer. CreateLevel receives the all-member setting.
                        Case TypeOf mvarSelectedItem Is Level
                            Try

                                Dim lvl As Level = mvarSelectedItem

                                SelectedCPMember = CPMember.CreateLevel(lvl, Me.IsAllMember)
                                Dim h As IHierarchy = mvarSelectedItem

                                Dim mdx_string As String = ""
                                Dim eliminate_MyMDX As Boolean = False
                                Dim lvlu As IHierarchy = h

                                If ListViewControl.SelectedItems.Count > 1 Then
                                    ReturnMDXmember(member_and, member_end, memUN)
                                Else
                                    ' For example, a level uniqueName with IsAllMember set gives
                                    ' "Aggregate" CRLF "(" CRLF uniqueName ".AllMembers" CRLF ")",
                                    ' which aggregates every member of the level.
                                    MyMDXx = "Aggregate" + vbCrLf + "(" + vbCrLf + lvlu.UniqueName + AllMemberOption + vbCrLf + ")"
                                End If
                                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                                LCM = Nothing
                                ' Level members get a "Level(caption).Aggregate" name. This is the
                                ' only case whose text also goes through FormatMdxSyntax before
                                ' the designer opens.
                                CPmemberName = "Level(" + Replace(lvlu.Caption, "||", "") + ").Aggregate"
                                MyMDXx = CommonRoutines.FormatMdxSyntax(MyMDXx)
                                Dim f As DialogCalculatedMemberDesigner = New DialogCalculatedMemberDesigner(lvlu.Heirarchy, CPmemberName, MyMDXx)
                                f.ImageList16 = ImageList16
                                f.ImageList16Olap = ImageList16Olap
                                f.InitialiseControlState()
                                If Not CPParentForm Is Nothing Then
                                    f.ShowDialog(CPParentForm)
                                    f.SendToBack()
                                    CPParentForm.BringToFront()
                                Else
                                    f.ShowDialog(Me)
                                    f.SendToBack()
                                    Me.BringToFront()
                                End If
                                If Not f Is Nothing AndAlso f.DialogOk Then
                                    LCM = f.LocalCalculatedMember
                                    MojFormatstring = f.Formatstring
                                    MojSolveOrder = f.SolveOrder
                                End If
                                f.Close()
                                f.Dispose()
                                f = Nothing

                                If LCM Is Nothing Then Continue For


                                CPmemb = CheckCPmember(SelectedCPMember)
                                If CPmemb Is Nothing Then Continue For
                            Catch ex As Exception
                            End Try

                        ' A CPLevel also gets its CPMember from CreateLevel, but its Aggregate
                        ' wraps the unique name without a .Members or .AllMembers suffix.
                        Case TypeOf mvarSelectedItem Is CPLevel
                            Dim CplvL As CPLevel = mvarSelectedItem
                            Try
                                SelectedCPMember = CPMember.CreateLevel(CplvL, Me.IsAllMember)
                                Dim h As IHierarchy = mvarSelectedItem
                                Dim mdx_string As String = ""
                                Dim eliminate_MyMDX As Boolean = False
                                Dim lvlu As IHierarchy = h

                                If ListViewControl.SelectedItems.Count > 1 Then
                                    ReturnMDXmember(member_and, member_end, memUN)
                                Else
                                    MyMDXx = "Aggregate" + vbCrLf + "(" + vbCrLf + lvlu.UniqueName + vbCrLf + ")"
                                    If Not lvlu.WithMemberExpression = "" Then
                                        WithMDXx = lvlu.WithMemberExpression
                                    End If
                                End If
                                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                                LCM = Nothing
                                ' The proposed name ends in ".Aggregate" rather than ".NewMember",
                                ' without the "Level" prefix used for server levels.
                                CPmemberName = "(" + Replace(lvlu.Caption, "||", "") + ").Aggregate"

                                Dim f As DialogCalculatedMemberDesigner = New DialogCalculatedMemberDesigner(lvlu.Heirarchy, CPmemberName, MyMDXx)
                                f.ImageList16 = ImageList16
                                f.ImageList16Olap = ImageList16Olap
                                f.InitialiseControlState()
                                If Not CPParentForm Is Nothing Then
                                    f.ShowDialog(CPParentForm)
                                    f.SendToBack()
                                    CPParentForm.BringToFront()
                                Else
                                    f.ShowDialog(Me)
                                    f.SendToBack()
                                    Me.BringToFront()
                                End If
                                If Not f Is Nothing AndAlso f.DialogOk Then
                                    LCM = f.LocalCalculatedMember
                                    MojFormatstring = f.Formatstring
                                    MojSolveOrder = f.SolveOrder
                                End If
                                f.Close()
                                f.Dispose()
                                f = Nothing

                                If LCM Is Nothing Then Continue For


                                CPmemb = CheckCPmember(SelectedCPMember)
                                If CPmemb Is Nothing Then Continue For
                            Catch ex As Exception
                            End Try

                        ' A local calculated member becomes a CPMember through CreateCPMemberLCM
                        ' before the usual Aggregate expression and designer steps.
                        Case TypeOf mvarSelectedItem Is LocalCalculatedMember
                            Try

                                ' uzima member iz tag-a (kliknuti)
                                Dim locmem As LocalCalculatedMember = mvarSelectedItem

                                SelectedCPMember = CPMember.CreateCPMemberLCM(locmem)

                                Dim h As IHierarchy = mvarSelectedItem
                                Dim mdx_string As String = ""
                                Dim eliminate_MyMDX As Boolean = False
                                Dim lvlu As IHierarchy = h

                                If ListViewControl.SelectedItems.Count > 1 Then
                                    ReturnMDXmember(member_and, member_end, memUN)
                                Else
                                    MyMDXx = "Aggregate" + vbCrLf + "(" + vbCrLf + lvlu.UniqueName + vbCrLf + ")"
                                    If Not lvlu.WithMemberExpression = "" Then
                                        WithMDXx = lvlu.WithMemberExpression
                                    End If
                                End If
                                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                                LCM = Nothing
                                CPmemberName = "(" + Replace(lvlu.Caption, "||", "") + ").NewMember"

                                Dim f As DialogCalculatedMemberDesigner = New DialogCalculatedMemberDesigner(lvlu.Heirarchy, CPmemberName, MyMDXx)
                                f.ImageList16 = ImageList16
                                f.ImageList16Olap = ImageList16Olap
                                f.InitialiseControlState()
                                If Not CPParentForm Is Nothing Then
                                    f.ShowDialog(CPParentForm)
                                    f.SendToBack()
                                    CPParentForm.BringToFront()
                                Else
                                    f.ShowDialog(Me)
                                    f.SendToBack()
                                    Me.BringToFront()
                                End If
                                If Not f Is Nothing AndAlso f.DialogOk Then
                                    LCM = f.LocalCalculatedMember
                                    MojFormatstring = f.Formatstring
                                    MojSolveOrder = f.SolveOrder
                                End If
                                f.Close()
                                f.Dispose()
                                f = Nothing

                                If LCM Is Nothing Then Continue For

                                CPmemb = CheckCPmember(SelectedCPMember)
                                If CPmemb Is Nothing Then Continue For

                                'Must recreate CPmember
                                CPmemb.CPMemberOption = CPMember.CPOption.LocalMember
                                ' The CPMember's name, tuple caption, tuple unique name and tuple
                                ' WITH text are taken from the member returned by the designer.
                                ' CPMemberOption is set again after the loop.
                                CPmemb.Name = LCM.Name
                                CPmemb.TupleCaption = LCM.Name
                                CPmemb.TupleMembersUN = LCM.UniqueName
                                CPmemb.TupleWithMemberExpression = LCM.WithMemberExpression

                            Catch ex As Exception
                            End Try
                        ' A local calculated set becomes a CPMember through CreateCPSet with the
                        ' all-member setting.
                        Case TypeOf mvarSelectedItem Is LocalCalculatedSet
                            Try

                                ' uzima member iz tag-a (kliknuti)
                                Dim LocalCalculatedSets_ As LocalCalculatedSet = mvarSelectedItem

                                SelectedCPMember = CPMember.CreateCPSet(LocalCalculatedSets_, Me.IsAllMember)
                                Dim h As IHierarchy = mvarSelectedItem
                                Dim mdx_string As String = ""
                                Dim eliminate_MyMDX As Boolean = False
                                Dim lvlu As IHierarchy = h

                                If ListViewControl.SelectedItems.Count > 1 Then
                                    ReturnMDXmember(member_and, member_end, memUN)
                                Else
                                    MyMDXx = "Aggregate" + vbCrLf + "(" + vbCrLf + lvlu.UniqueName + vbCrLf + ")"
                                    If Not lvlu.WithMemberExpression = "" Then
                                        WithMDXx = lvlu.WithMemberExpression
                                    End If
                                End If
                                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                                LCM = Nothing
                                ' This case builds the proposed name from the set's Name rather
                                ' than its Caption.
                                CPmemberName = "(" + Replace(lvlu.Name, "||", "") + ").NewMember"

                                Dim f As DialogCalculatedMemberDesigner = New DialogCalculatedMemberDesigner(lvlu.Heirarchy, CPmemberName, MyMDXx)
                                f.ImageList16 = ImageList16
                                f.ImageList16Olap = ImageList16Olap
                                f.InitialiseControlState()
                                If Not CPParentForm Is Nothing Then
                                    f.ShowDialog(CPParentForm)
                                    f.SendToBack()
                                    CPParentForm.BringToFront()
                                Else
                                    f.ShowDialog(Me)
                                    f.SendToBack()
                                    Me.BringToFront()
                                End If
                                If Not f Is Nothing AndAlso f.DialogOk Then
                                    LCM = f.LocalCalculatedMember
                                    MojFormatstring = f.Formatstring
                                    MojSolveOrder = f.SolveOrder
                                End If
                                f.Close()
                                f.Dispose()
                                f = Nothing

                                If LCM Is Nothing Then Continue For


                                CPmemb = CheckCPmember(SelectedCPMember)
                                If CPmemb Is Nothing Then Continue For

                                'Must recreate CPmember
                                CPmemb.CPMemberOption = CPMember.CPOption.LocalMember
                                ' As with local members, the designer's result supplies the name
                                ' and tuple fields of CPmemb.
                                CPmemb.Name = LCM.Name
                                CPmemb.TupleCaption = LCM.Name
                                CPmemb.TupleMembersUN = LCM.UniqueName
                                CPmemb.TupleWithMemberExpression = LCM.WithMemberExpression

                            Catch ex As Exception
                            End Try
                        ' Any other item type leaves CPmemb as Nothing, so nothing is added after
                        ' the loop.
                        Case Else
                    End Select
                Next

                ' CPmemb is assigned only after a non-Nothing LCM has been checked, so LCM can be
                ' read safely inside this block.
                If Not CPmemb Is Nothing Then
                    ' The designer's format string and integer solve order are stored as text.
                    ' CPmemb.Caption and UniqueName, read before the option changes, become the
                    ' base member fields.
                    CPmemb.MathFormatStringByUser = MojFormatstring.ToString
                    CPmemb.MathSolveOrder = MojSolveOrder.ToString
                    CPmemb.MCPBaseElement = CPmemb.MCPBaseElement

                    ' The list caption is the name entered in the designer. The designer's
                    ' expression is stored after the fixed "7|||" prefix, and the member is marked
                    ' with the Math option.
                    CPmemb.MathCaptionByUser = LCM.Name
                    CPmemb.MathOperationType = "7|||" + LCM.Expression
                    CPmemb.MathBaseMemberCaption = CPmemb.Caption
                    CPmemb.MathBaseMemberUniqueName = CPmemb.UniqueName
                    CPmemb.CPMemberOption = CPMember.CPOption.Math

                    ' A non-empty WithMDXx is stored behind a " | " prefix. For example, "X |"
                    ' from a measure is stored as " | X |".
                    If Not WithMDXx = "" Then CPmemb.MathBaseMemberWithExpression = " | " & WithMDXx

                    ' A user format string is shown only when the parent form reads cell
                    ' properties. If the parent form does not yet use them, the user is asked
                    ' whether to switch them on.
                    If Not MojFormatstring = "" Then
                        If CPParentForm IsNot Nothing AndAlso CPParentForm.IsUseCell_Properties = False Then
                            If Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER _
                                & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER_1 & vbCrLf _
                                 & My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER_2 _
                                 & "." & vbCrLf & vbCrLf & My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER_3 & "?" _
                                , "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                                ' The parent chain is walked up to seven levels from this control.
                                ' If the chain ends early, CntrWalk becomes Nothing and the
                                ' TryCast fails.
                                Dim f As Form = Me.FindForm
                                Dim CntrWalk As Control = Me
                                For i As Integer = 1 To 7
                                    If CntrWalk Is Nothing Then Exit For
                                    CntrWalk = CntrWalk.Parent
                                Next
                                Dim CubePlayerCntr As Form = TryCast(CntrWalk, Form)
                                ' When the seventh ancestor is not a Form, the handler returns
                                ' here. The new member is then never added to the list, even
                                ' though the user answered Yes.
                                If CubePlayerCntr Is Nothing Then Exit Sub

                                ' Turning on cell properties together with the format string,
                                ' value, formatted value and cell ordinal flags lets the parent
                                ' form show the user's format string.
                                CPParentForm.IsUseCell_Properties = True
                                CPParentForm.cell_FORMAT_STRING = True
                                CPParentForm.cell_VALUE = True
                                CPParentForm.cell_FORMATTED_VALUE = True
                                CPParentForm.cell_CELL_ORDINAL = True
                            End If
                        End If
                    End If

                    ' The member is added under its designer caption. AddListItem is given 53 for
                    ' members of the measure dimension and 34 for all others.
                    Dim NewItem As ListViewItem
                    If CPmemb.Heirarchy.DimensionType = Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.MeasureDimension Then
                        NewItem = AddListItem(CPmemb.MathCaptionByUser, CPmemb, 53)
                    Else
                        NewItem = AddListItem(CPmemb.MathCaptionByUser, CPmemb, 34)
                    End If
                    ' The new CPMember is kept as the item's Tag.
                    NewItem.Tag = CPmemb
                    ListViewControl.Refresh()

                    ' Listeners are told that the list view contents changed.
                    RaiseEvent PropertyChanged(Me, PropertyEnum.PropListView, Nothing)

                End If
            End If
        End Sub


#End Region 'Context menu - Create members

    End Class 'QueryDesignerDataSource

End Namespace 'GarroTix.Controls.MSOlap80.InteropAdomd

#End Region 'Member Creation
