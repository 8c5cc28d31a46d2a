' Builds a "simple calculation" calculated member from the items selected in the data-source list
' view, through one left-click menu handler. The handler checks the selected hierarchies, requires
' more than one selected item and asks the user for an operator with FormSelectOperator. It then
' branches on the exact runtime type of mvarSelectedItem to build an MDX expression, using
' ReturnMDXmember or ReturnMDXmeasure, and opens DialogCalculatedMemberDesigner with it. A
' confirmed dialog yields a LocalCalculatedMember, which is mapped to a CPMember through
' CheckCPmember and added to the list, and PropertyChanged is raised. The class fields MyMDXx,
' WithMDXx and OperatorMDX hold the expression text while it is built, and BlocCheckedChange is
' held true while the source items are unchecked.
Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Source
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region " Context menus "

#Region " Calculated member Simple calculation "

    ''' <summary>
    ''' Handles the mouse event for the simple-calculation menu entry. Each exit before the shared
    ''' block at the end of the method leaves the list view and the query unchanged. Only a
    ''' confirmed operator dialog, a confirmed designer dialog and a non-Nothing result from
    ''' CheckCPmember lead to a new list item.
    ''' </summary>
    Private Sub OnMenuCreateMemberSimpleCalculation(ByVal sender As Object, ByVal e As MouseEventArgs)
        'Simple calculation

        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        ' mvarSelectedItem is the object whose runtime type chooses the branch below, so nothing
        ' can be built without it.
        If mvarSelectedItem Is Nothing Then Exit Sub

        ' LvCheckHierarchies judges the whole current selection, not just mvarSelectedItem. On
        ' failure the two localized message parts are joined with a period and a line break, and
        ' the handler stops before any state is touched.
        If Not LvCheckHierarchies(Me.ListViewControl.SelectedItems) Then
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0052_HIERARCHY_RESTRICTION_0 & _
                            "." & vbCrLf & _
                            My.Resources.CubePlayerLocalization.Z0052_HIERARCHY_RESTRICTION_1 & _
                            ".", "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' These class-level strings are filled by the branches below, and the measure branch
        ' appends to both MyMDXx and WithMDXx. Clearing them here keeps text from an earlier run
        ' out of the new expression.
        MyMDXx = ""
        WithMDXx = ""
        OperatorMDX = ""

        Dim aTemp As String
        Dim oTuple As CPMember
        Dim oCalculatedMember As CPMember
        Dim aTupleName As String
        Dim aHilight1 As String
        Dim aHilight2 As String
        Dim myDialog As DialogCalculatedMemberDesigner
        Dim OlapElement As LocalCalculatedMember

        Dim lvwItem As ListViewItem

        Dim aFormat As String

        ' Explicit initial values keep every variable defined on every path. aHilight1, aHilight2
        ' and aFormat stay empty unless the operator dialog is confirmed.
        oTuple = Nothing
        oCalculatedMember = Nothing
        aTupleName = ""
        aHilight2 = ""
        aHilight1 = ""
        aFormat = ""
        aTemp = ""

        ' aTemp is read only by the Level branch. There it follows the level's unique name in the
        ' set passed to Aggregate, giving for example "[Time].[Year].AllMembers" when IsAllMember
        ' is set and "[Time].[Year].Members" otherwise.
        If IsAllMember Then
            aTemp = ".AllMembers"
        Else
            aTemp = ".Members"
        End If

        ' The handler continues only when more than one item is selected. A single selection shows
        ' the warning in the Else part and returns, although that text asks for exactly two items
        ' while any count above one is accepted.
        If ListViewControl.SelectedItems.Count > 1 Then

            Dim IsReturn As Boolean

            IsReturn = False

            ' The operator dialog is created with two empty strings and gets the control's image
            ' lists before SetButtonIcons is called.
            Dim FormSelectOperator As New FormSelectOperator_New("", "")

            FormSelectOperator.ImageList16 = ImageList16
            FormSelectOperator.ImageList16Olap = ImageList16Olap
            FormSelectOperator.SetButtonIcons()

            ' The dialog is owned by CPParentForm when one is set and by this control otherwise.
            ' After the modal call returns, the dialog is pushed back and its owner is brought to
            ' the front. The same pattern is used for every dialog in this handler.
            If Not CPParentForm Is Nothing Then
                FormSelectOperator.ShowDialog(CPParentForm)
                FormSelectOperator.SendToBack()
                CPParentForm.BringToFront()
            Else
                FormSelectOperator.ShowDialog(Me)
                FormSelectOperator.SendToBack()
                Me.BringToFront()
            End If

            ' DialogOk marks a confirmed dialog. MojMemberName becomes aHilight2, and only a
            ' non-empty name also sets aHilight1 to a line break plus a closing parenthesis. These
            ' two strings and MojFormat are the pieces later passed to ReturnMDXmember or
            ' ReturnMDXmeasure.
            If FormSelectOperator.DialogOk Then
                IsReturn = True
                aHilight2 = FormSelectOperator.MojMemberName
                If aHilight2 <> "" Then aHilight1 = vbCrLf & ")"
                aFormat = FormSelectOperator.MojFormat
            End If

            ' The dialog's values are copied into locals before it is closed and disposed, so
            ' nothing after this point reads from the form.
            FormSelectOperator.Close()
            FormSelectOperator.Dispose()
            FormSelectOperator = Nothing

            ' A cancelled operator dialog ends the handler with no list or query change.
            If Not IsReturn Then Exit Sub

        Else

            MessageBox.Show("You have to select two elements.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.BringToFront()
            Exit Sub

        End If

        ' The comparison uses the exact runtime type, so a subclass of any listed type matches
        ' none of the branches. In that case oCalculatedMember stays Nothing and the shared block
        ' at the end is skipped.
        If mvarSelectedItem.GetType Is GetType(CPMember) Then
            Try
                ' For a CPMember the selected object itself serves as the tuple passed to
                ' CheckCPmember. The branches for other types build a CPMember first.
                oTuple = CType(mvarSelectedItem, CPMember)

                Dim objIHeririchy As Object
                Dim oDefaultMember As Object = Nothing
                Dim MojAggregate As Boolean = False

                ' The cast to IHierarchy throws when the selected object does not implement it.
                ' The Catch of this branch then shows the exception message.
                objIHeririchy = CType(mvarSelectedItem, IHierarchy)
                Dim IHierarchy As IHierarchy

                IHierarchy = objIHeririchy

                If ListViewControl.SelectedItems.Count > 1 Then
                    ' With several items selected, ReturnMDXmember receives the operator pieces
                    ' and format from the operator dialog.
                    ReturnMDXmember(aHilight2, aHilight1, aFormat)
                Else
                    MyMDXx = "Aggregate" & vbCrLf & "(" & vbCrLf & IHierarchy.UniqueName & vbCrLf & ")"
                    If IHierarchy.WithMemberExpression <> "" Then
                        WithMDXx = IHierarchy.WithMemberExpression
                    End If
                End If

                ' A vertical bar is the line separator inside the built text, and every bar
                ' becomes a line break before the dialog shows it. For example, "A|B" becomes "A"
                ' and "B" on separate lines.
                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                OlapElement = Nothing

                ' The proposed name wraps the hierarchy caption with every "||" removed. A caption
                ' "Sales||Amount" gives "(SalesAmount).NewMember".
                aTupleName = "(" & Replace(CType(IHierarchy, IBaseOlapElement).Caption, "||", "") & ").NewMember"

                ' The designer receives the hierarchy object, the proposed name, the expression
                ' and a WITH expression. This branch passes an empty WITH expression, so text
                ' gathered in WithMDXx reaches the new member only through the shared block at the
                ' end.
                myDialog = New DialogCalculatedMemberDesigner(IHierarchy.Heirarchy, aTupleName, MyMDXx, "")

                myDialog.ImageList16 = ImageList16
                myDialog.ImageList16Olap = ImageList16Olap
                ' The image lists are assigned before InitialiseControlState is called, the same
                ' order used for the operator dialog.
                myDialog.InitialiseControlState()
                If Not CPParentForm Is Nothing Then
                    myDialog.ShowDialog(CPParentForm)
                    myDialog.SendToBack()
                    CPParentForm.BringToFront()
                Else
                    myDialog.ShowDialog(Me)
                    myDialog.SendToBack()
                    Me.BringToFront()
                End If
                ' LocalCalculatedMember is read only after a confirmed dialog, so a cancelled
                ' dialog leaves OlapElement as Nothing.
                If Not myDialog Is Nothing AndAlso myDialog.DialogOk Then
                    OlapElement = myDialog.LocalCalculatedMember
                End If
                ' The result is already held in OlapElement, so the dialog is closed and disposed
                ' whatever the outcome, and a Nothing result then ends the handler.
                myDialog.Close()
                myDialog.Dispose()
                myDialog = Nothing
                If OlapElement Is Nothing Then Exit Sub

                ' CheckCPmember turns the tuple into the CPMember that the shared block fills in
                ' and adds to the list. A Nothing result ends the handler without a list change.
                oCalculatedMember = CheckCPmember(oTuple)

                If oCalculatedMember Is Nothing Then Exit Sub
            Catch ex As Exception
                ' Any exception in this branch is shown as a warning and is not rethrown.
                ' Execution then continues at the shared block after the type branches.
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        ElseIf mvarSelectedItem.GetType Is GetType(Measure) Then
            Try
                Dim oMeasure As Measure

                oMeasure = CType(mvarSelectedItem, Measure)

                Dim objIHeririchy As Object
                Dim oDefaultMember As Object = Nothing
                Dim MojAggregate As Boolean = False

                objIHeririchy = CType(mvarSelectedItem, IHierarchy)
                Dim IHierarchy As IHierarchy

                IHierarchy = objIHeririchy

                If ListViewControl.SelectedItems.Count > 1 Then
                    ' Measures build their expression through ReturnMDXmeasure rather than
                    ' ReturnMDXmember, with the same operator pieces and format.
                    ReturnMDXmeasure(aHilight2, aHilight1, aFormat)
                Else

                    ' A tuple-based measure adds its TupleMDX and a plain measure adds its unique
                    ' name, in each case followed by a space and aFormat.
                    If oMeasure.IsItTuple = True Then
                        MyMDXx = MyMDXx & oMeasure.TupleMDX & " " & aFormat
                    Else
                        MyMDXx = MyMDXx & CType(oMeasure, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName & " " & aFormat
                    End If


                    ' The matching WITH text is appended to WithMDXx with a trailing " |". The bar
                    ' becomes the separator when the shared block joins the WITH texts.
                    If oMeasure.IsItTuple = True Then
                        If oMeasure.TupleWithMemberExpressionMDX <> "" Then
                            WithMDXx = WithMDXx & oMeasure.TupleWithMemberExpressionMDX & " |"
                        End If
                    Else
                        If oMeasure.WithMemberExpression <> "" Then
                            WithMDXx = WithMDXx & oMeasure.WithMemberExpression & " |"
                        End If
                    End If
                End If

                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                OlapElement = Nothing

                ' The proposed name is built the same way as in the CPMember branch, from the
                ' measure's caption with every "||" removed.
                aTupleName = "(" & Replace(CType(IHierarchy, IBaseOlapElement).Caption, "||", "") & ").NewMember"

                myDialog = New DialogCalculatedMemberDesigner(IHierarchy.Heirarchy, aTupleName, MyMDXx, "")

                myDialog.ImageList16 = ImageList16
                myDialog.ImageList16Olap = ImageList16Olap
                myDialog.InitialiseControlState()
                If Not CPParentForm Is Nothing Then
                    myDialog.ShowDialog(CPParentForm)
                    myDialog.SendToBack()
                    CPParentForm.BringToFront()
                Else
                    myDialog.ShowDialog(Me)
                    myDialog.SendToBack()
                    Me.BringToFront()
                End If
                If Not myDialog Is Nothing AndAlso myDialog.DialogOk Then
                    OlapElement = myDialog.LocalCalculatedMember
                End If
                myDialog.Close()
                myDialog.Dispose()
                myDialog = Nothing
                If OlapElement Is Nothing Then Exit Sub

                oCalculatedMember = CheckCPmember(oTuple)

                If oCalculatedMember Is Nothing Then Exit Sub

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        ElseIf mvarSelectedItem.GetType Is GetType(Member) Then
            Try
                Dim omember As Member

                ' A plain Member is wrapped in a new CPMember, with two True flags, before the
                ' expression is built. That wrapper is the tuple later passed to CheckCPmember.
                omember = CType(mvarSelectedItem, Member)

                oTuple = New CPMember(omember, True, True)

                Dim objIHeririchy As Object
                Dim oDefaultMember As Object = Nothing
                Dim MojAggregate As Boolean = False

                objIHeririchy = CType(mvarSelectedItem, IHierarchy)
                Dim IHeririchy As IHierarchy

                IHeririchy = objIHeririchy

                If ListViewControl.SelectedItems.Count > 1 Then
                    ReturnMDXmember(aHilight2, aHilight1, aFormat)
                Else
                    MyMDXx = "Aggregate" & vbCrLf & "(" & vbCrLf & IHeririchy.UniqueName & vbCrLf & ")"
                End If

                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                OlapElement = Nothing

                aTupleName = "(" & Replace(CType(IHeririchy, IBaseOlapElement).Caption, "||", "") & ").NewMember"

                ' This is the only branch that hands the WithMDXx gathered so far to the designer
                ' instead of an empty WITH expression.
                myDialog = New DialogCalculatedMemberDesigner(IHeririchy.Heirarchy, aTupleName, MyMDXx, WithMDXx)

                myDialog.ImageList16 = ImageList16
                myDialog.ImageList16Olap = ImageList16Olap
                myDialog.InitialiseControlState()
                If Not CPParentForm Is Nothing Then
                    myDialog.ShowDialog(CPParentForm)
                    myDialog.SendToBack()
                    CPParentForm.BringToFront()
                Else
                    myDialog.ShowDialog(Me)
                    myDialog.SendToBack()
                    Me.BringToFront()
                End If
                If Not myDialog Is Nothing AndAlso myDialog.DialogOk Then
                    OlapElement = myDialog.LocalCalculatedMember
                End If
                myDialog.Close()
                myDialog.Dispose()
                myDialog = Nothing
                If OlapElement Is Nothing Then Exit Sub

                oCalculatedMember = CheckCPmember(oTuple)

                If oCalculatedMember Is Nothing Then Exit Sub
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        ElseIf mvarSelectedItem.GetType Is GetType(RangeMember) Then
            Dim oRangeMember As RangeMember
            ' The range member is cast outside the Try, so a failure of that cast is not caught by
            ' this branch's handler.
            oRangeMember = CType(mvarSelectedItem, RangeMember)

            Try
                ' CreateCPRangeMember builds the tuple from the range member. Here the default
                ' Aggregate text uses that tuple's unique name rather than the hierarchy's.
                oTuple = CPMember.CreateCPRangeMember(CType(oRangeMember, IHierarchy))

                Dim objIHeririchy As Object
                Dim oDefaultMember As Object = Nothing
                Dim MojAggregate As Boolean = False

                objIHeririchy = CType(mvarSelectedItem, IHierarchy)
                Dim IHeririchy As IHierarchy

                IHeririchy = objIHeririchy

                If ListViewControl.SelectedItems.Count > 1 Then
                    ReturnMDXmember(aHilight2, aHilight1, aFormat)
                Else
                    MyMDXx = "Aggregate" & vbCrLf & "(" & vbCrLf & oTuple.UniqueName & vbCrLf & ")"
                    If IHeririchy.WithMemberExpression <> "" Then
                        WithMDXx = oTuple.WithMemberExpression
                    End If
                End If

                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                OlapElement = Nothing

                ' The proposed name comes from the range member's Caption with every "||" removed,
                ' and both outcomes of the DefaultAction test build the same text.
                If oRangeMember.DefaultAction = CPParallelPeriod.CPOption.CP_None Then
                    aTupleName = "(" & _
                                    Replace(oRangeMember.Caption, "||", "") & _
                                ").NewMember"
                Else
                    aTupleName = "(" & _
                                    Replace(oRangeMember.Caption, "||", "") & _
                                ").NewMember"
                End If

                myDialog = New DialogCalculatedMemberDesigner(IHeririchy.Heirarchy, aTupleName, MyMDXx, "")

                myDialog.ImageList16 = ImageList16
                myDialog.ImageList16Olap = ImageList16Olap
                myDialog.InitialiseControlState()
                If Not CPParentForm Is Nothing Then
                    myDialog.ShowDialog(CPParentForm)
                    myDialog.SendToBack()
                    CPParentForm.BringToFront()
                Else
                    myDialog.ShowDialog(Me)
                    myDialog.SendToBack()
                    Me.BringToFront()
                End If
                If Not myDialog Is Nothing AndAlso myDialog.DialogOk Then
                    OlapElement = myDialog.LocalCalculatedMember
                End If
                myDialog.Close()
                myDialog.Dispose()
                myDialog = Nothing
                If OlapElement Is Nothing Then Exit Sub

                oCalculatedMember = CheckCPmember(oTuple)

                If oCalculatedMember Is Nothing Then Exit Sub
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        ElseIf mvarSelectedItem.GetType Is GetType(TimeMember) Then
            Dim oRangeMember As TimeMember

            ' As with the range member, the time member is cast before the Try begins.
            oRangeMember = CType(mvarSelectedItem, TimeMember)

            Try
                ' CreateCPTimeMember builds the tuple from the time member. As in the range
                ' branch, the default Aggregate text uses the tuple's unique name.
                oTuple = CPMember.CreateCPTimeMember(CType(oRangeMember, IHierarchy))

                Dim objIHeririchy As Object
                Dim oDefaultMember As Object = Nothing
                Dim MojAggregate As Boolean = False

                objIHeririchy = CType(mvarSelectedItem, IHierarchy)
                Dim IHeririchy As IHierarchy

                IHeririchy = objIHeririchy

                If ListViewControl.SelectedItems.Count > 1 Then
                    ReturnMDXmember(aHilight2, aHilight1, aFormat)
                Else
                    MyMDXx = "Aggregate" & vbCrLf & "(" & vbCrLf & oTuple.UniqueName & vbCrLf & ")"
                    If IHeririchy.WithMemberExpression <> "" Then
                        WithMDXx = oTuple.WithMemberExpression
                    End If
                End If

                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                OlapElement = Nothing

                ' The proposed name is built from the time member's caption exactly as in the
                ' range branch.
                If oRangeMember.DefaultAction = CPParallelPeriod.CPOption.CP_None Then
                    aTupleName = "(" & _
                                    Replace(oRangeMember.Caption, "||", "") & _
                                ").NewMember"
                Else
                    aTupleName = "(" & _
                                    Replace(oRangeMember.Caption, "||", "") & _
                                ").NewMember"
                End If

                myDialog = New DialogCalculatedMemberDesigner(IHeririchy.Heirarchy, aTupleName, MyMDXx, "")

                myDialog.ImageList16 = ImageList16
                myDialog.ImageList16Olap = ImageList16Olap
                myDialog.InitialiseControlState()
                If Not CPParentForm Is Nothing Then
                    myDialog.ShowDialog(CPParentForm)
                    myDialog.SendToBack()
                    CPParentForm.BringToFront()
                Else
                    myDialog.ShowDialog(Me)
                    myDialog.SendToBack()
                    Me.BringToFront()
                End If
                If Not myDialog Is Nothing AndAlso myDialog.DialogOk Then
                    OlapElement = myDialog.LocalCalculatedMember
                End If
                myDialog.Close()
                myDialog.Dispose()
                myDialog = Nothing
                If OlapElement Is Nothing Then Exit Sub

                oCalculatedMember = CheckCPmember(oTuple)

                If oCalculatedMember Is Nothing Then Exit Sub
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        ElseIf mvarSelectedItem.GetType Is GetType(Level) Then
            Try
                Dim olevel As Level
                olevel = CType(mvarSelectedItem, Level)

                ' CreateLevel receives IsAllMember, the same flag that chose aTemp, so the tuple
                ' and the default Aggregate text follow one setting.
                oTuple = CPMember.CreateLevel(CType(olevel, IHierarchy), IsAllMember)

                Dim objIHeririchy As Object
                Dim oDefaultMember As Object = Nothing
                Dim MojAggregate As Boolean = False

                objIHeririchy = CType(mvarSelectedItem, IHierarchy)
                Dim IHeririchy As IHierarchy

                IHeririchy = objIHeririchy

                If ListViewControl.SelectedItems.Count > 1 Then
                    ReturnMDXmember(aHilight2, aHilight1, aFormat)
                Else
                    ' Only this branch adds aTemp, so Aggregate works on the level's member set
                    ' rather than on the level's unique name alone.
                    MyMDXx = "Aggregate" & vbCrLf & "(" & vbCrLf & IHeririchy.UniqueName & aTemp & vbCrLf & ")"
                End If

                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                OlapElement = Nothing

                ' Level names get a "Level(" prefix and an ".Aggregate" suffix. A level captioned
                ' "Year" gives "Level(Year).Aggregate".
                aTupleName = "Level(" & Replace(CType(IHeririchy, IBaseOlapElement).Caption, "||", "") & ").Aggregate"

                ' Only the Level branch passes the expression through FormatMdxSyntax before
                ' showing it. The other branches show the text with only the bars turned into line
                ' breaks.
                MyMDXx = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.FormatMdxSyntax(MyMDXx)

                myDialog = New DialogCalculatedMemberDesigner(IHeririchy.Heirarchy, aTupleName, MyMDXx, "")

                myDialog.ImageList16 = ImageList16
                myDialog.ImageList16Olap = ImageList16Olap
                myDialog.InitialiseControlState()
                If Not CPParentForm Is Nothing Then
                    myDialog.ShowDialog(CPParentForm)
                    myDialog.SendToBack()
                    CPParentForm.BringToFront()
                Else
                    myDialog.ShowDialog(Me)
                    myDialog.SendToBack()
                    Me.BringToFront()
                End If
                If Not myDialog Is Nothing AndAlso myDialog.DialogOk Then
                    OlapElement = myDialog.LocalCalculatedMember
                End If
                myDialog.Close()
                myDialog.Dispose()
                myDialog = Nothing
                If OlapElement Is Nothing Then Exit Sub

                oCalculatedMember = CheckCPmember(oTuple)

                If oCalculatedMember Is Nothing Then Exit Sub
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        ElseIf mvarSelectedItem.GetType Is GetType(CPLevel) Then
            Try
                Dim oCpLevel As CPLevel
                oCpLevel = CType(mvarSelectedItem, CPLevel)

                ' A CPLevel also goes through CreateLevel with IsAllMember. Its default text uses
                ' the unique name without aTemp and copies the hierarchy's WITH expression when
                ' that is not empty.
                oTuple = CPMember.CreateLevel(CType(oCpLevel, IHierarchy), IsAllMember)

                Dim objIHeririchy As Object
                Dim oDefaultMember As Object = Nothing
                Dim MojAggregate As Boolean = False

                objIHeririchy = CType(mvarSelectedItem, IHierarchy)
                Dim IHeririchy As IHierarchy

                IHeririchy = objIHeririchy

                If ListViewControl.SelectedItems.Count > 1 Then
                    ReturnMDXmember(aHilight2, aHilight1, aFormat)
                Else
                    MyMDXx = "Aggregate" & vbCrLf & "(" & vbCrLf & IHeririchy.UniqueName & vbCrLf & ")"
                    If IHeririchy.WithMemberExpression <> "" Then
                        WithMDXx = IHeririchy.WithMemberExpression
                    End If
                End If

                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                OlapElement = Nothing

                ' The CPLevel name keeps the ".Aggregate" suffix but has no "Level" prefix, giving
                ' for example "(Year).Aggregate".
                aTupleName = "(" & Replace(CType(IHeririchy, IBaseOlapElement).Caption, "||", "") & ").Aggregate"

                myDialog = New DialogCalculatedMemberDesigner(IHeririchy.Heirarchy, aTupleName, MyMDXx, "")

                myDialog.ImageList16 = ImageList16
                myDialog.ImageList16Olap = ImageList16Olap
                myDialog.InitialiseControlState()
                If Not CPParentForm Is Nothing Then
                    myDialog.ShowDialog(CPParentForm)
                    myDialog.SendToBack()
                    CPParentForm.BringToFront()
                Else
                    myDialog.ShowDialog(Me)
                    myDialog.SendToBack()
                    Me.BringToFront()
                End If
                If Not myDialog Is Nothing AndAlso myDialog.DialogOk Then
                    OlapElement = myDialog.LocalCalculatedMember
                End If
                myDialog.Close()
                myDialog.Dispose()
                myDialog = Nothing
                If OlapElement Is Nothing Then Exit Sub

                oCalculatedMember = CheckCPmember(oTuple)

                If oCalculatedMember Is Nothing Then Exit Sub

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        ElseIf mvarSelectedItem.GetType Is GetType(LocalCalculatedMember) Then
            Try
                Dim oLocalCalculatedMember As LocalCalculatedMember

                oLocalCalculatedMember = CType(mvarSelectedItem, LocalCalculatedMember)

                ' A local calculated member is turned into a tuple by CreateCPMemberLCM. Its own
                ' WITH expression, when not empty, goes into WithMDXx for the default case.
                oTuple = CPMember.CreateCPMemberLCM(CType(oLocalCalculatedMember, IHierarchy))

                Dim objIHeririchy As Object
                Dim oDefaultMember As Object = Nothing
                Dim MojAggregate As Boolean = False

                objIHeririchy = CType(mvarSelectedItem, IHierarchy)
                Dim IHeririchy As IHierarchy

                IHeririchy = objIHeririchy

                If ListViewControl.SelectedItems.Count > 1 Then
                    ReturnMDXmember(aHilight2, aHilight1, aFormat)
                Else
                    MyMDXx = "Aggregate" & vbCrLf & "(" & vbCrLf & IHeririchy.UniqueName & vbCrLf & ")"
                    If IHeririchy.WithMemberExpression <> "" Then
                        WithMDXx = IHeririchy.WithMemberExpression
                    End If
                End If

                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                OlapElement = Nothing

                aTupleName = "(" & Replace(CType(IHeririchy, IBaseOlapElement).Caption, "||", "") & ").NewMember"

                myDialog = New DialogCalculatedMemberDesigner(IHeririchy.Heirarchy, aTupleName, MyMDXx, "")

                myDialog.ImageList16 = ImageList16
                myDialog.ImageList16Olap = ImageList16Olap
                myDialog.InitialiseControlState()
                If Not CPParentForm Is Nothing Then
                    myDialog.ShowDialog(CPParentForm)
                    myDialog.SendToBack()
                    CPParentForm.BringToFront()
                Else
                    myDialog.ShowDialog(Me)
                    myDialog.SendToBack()
                    Me.BringToFront()
                End If
                If Not myDialog Is Nothing AndAlso myDialog.DialogOk Then
                    OlapElement = myDialog.LocalCalculatedMember
                End If
                myDialog.Close()
                myDialog.Dispose()
                myDialog = Nothing
                If OlapElement Is Nothing Then Exit Sub

                oCalculatedMember = CheckCPmember(oTuple)

                If oCalculatedMember Is Nothing Then Exit Sub

                ' Once CheckCPmember succeeds, this branch writes the dialog result's name, unique
                ' name and WITH expression into the CPMember with the CP_Set option. The shared
                ' block that follows then assigns these properties again.
                oCalculatedMember.CPMemberOption = CPMember.CPOption.CP_Set
                oCalculatedMember.Name = CType(OlapElement, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
                oCalculatedMember.TupleCaption = CType(OlapElement, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
                oCalculatedMember.TupleMembersUN = CType(OlapElement, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
                oCalculatedMember.TupleWithMemberExpression = OlapElement.WithMemberExpression
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        ElseIf mvarSelectedItem.GetType Is GetType(LocalCalculatedSet) Then
            Try
                Dim oLocalCalculatedMember As LocalCalculatedSet
                oLocalCalculatedMember = CType(mvarSelectedItem, LocalCalculatedSet)

                ' CreateCPSet receives IsAllMember and Nothing for its third argument.
                oTuple = CPMember.CreateCPSet(CType(oLocalCalculatedMember, IHierarchy), IsAllMember, Nothing)

                Dim objIHeririchy As Object
                Dim oDefaultMember As Object = Nothing
                Dim MojAggregate As Boolean = False

                objIHeririchy = CType(mvarSelectedItem, IHierarchy)
                Dim IHeririchy As IHierarchy

                IHeririchy = objIHeririchy

                If ListViewControl.SelectedItems.Count > 1 Then
                    ReturnMDXmember(aHilight2, aHilight1, aFormat)
                Else
                    MyMDXx = "Aggregate" & vbCrLf & "(" & vbCrLf & IHeririchy.UniqueName & vbCrLf & ")"
                    If IHeririchy.WithMemberExpression <> "" Then
                        WithMDXx = IHeririchy.WithMemberExpression
                    End If
                End If

                MyMDXx = Replace(MyMDXx, "|", vbCrLf)

                OlapElement = Nothing

                ' A local calculated set takes its proposed name from IBaseObject.Name rather than
                ' from a caption. The "||" removal is the same as in the other branches.
                aTupleName = "(" & Replace(CType(IHeririchy, IBaseObject).Name, "||", "") & ").NewMember"

                myDialog = New DialogCalculatedMemberDesigner(IHeririchy.Heirarchy, aTupleName, MyMDXx, "")

                myDialog.ImageList16 = ImageList16
                myDialog.ImageList16Olap = ImageList16Olap
                myDialog.InitialiseControlState()
                If Not CPParentForm Is Nothing Then
                    myDialog.ShowDialog(CPParentForm)
                    myDialog.SendToBack()
                    CPParentForm.BringToFront()
                Else
                    myDialog.ShowDialog(Me)
                    myDialog.SendToBack()
                    Me.BringToFront()
                End If
                If Not myDialog Is Nothing AndAlso myDialog.DialogOk Then
                    OlapElement = myDialog.LocalCalculatedMember
                End If
                myDialog.Close()
                myDialog.Dispose()
                myDialog = Nothing
                If OlapElement Is Nothing Then Exit Sub

                oCalculatedMember = CheckCPmember(oTuple)

                If oCalculatedMember Is Nothing Then Exit Sub

                ' As in the local-member branch, these values are written here and assigned again
                ' in the shared block below.
                oCalculatedMember.CPMemberOption = CPMember.CPOption.CP_Set
                oCalculatedMember.Name = CType(OlapElement, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
                oCalculatedMember.TupleCaption = CType(OlapElement, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
                oCalculatedMember.TupleMembersUN = CType(OlapElement, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
                oCalculatedMember.TupleWithMemberExpression = OlapElement.WithMemberExpression
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If

        ' This shared completion block runs only when a branch produced a CPMember. It copies the
        ' name, caption and unique name from the designer's result and marks the member as a
        ' simple calculation.
        If Not oCalculatedMember Is Nothing Then
            oCalculatedMember.CPMemberOption = CPMember.CPOption.CP_Simple
            oCalculatedMember.Name = CType(OlapElement, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
            oCalculatedMember.TupleCaption = CType(OlapElement, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
            oCalculatedMember.TupleMembersUN = CType(OlapElement, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
            oCalculatedMember.TupleWithMemberExpression = OlapElement.WithMemberExpression

            ' The WITH text collected while building the expression is appended after the dialog's
            ' own WITH expression, joined by " | ". A dialog expression "X" and a collected "Y |"
            ' give "X | Y |".
            If WithMDXx <> "" Then
                oCalculatedMember.TupleWithMemberExpression = oCalculatedMember.TupleWithMemberExpression & " | " & WithMDXx

            End If


            ' BlocCheckedChange is true only while the loop unchecks the source items, so other
            ' code can tell these programmatic changes apart from user clicks.
            BlocCheckedChange = True
            Dim mymember As ListViewItem

            ' Every selected source item is unchecked, so the items combined into the new member
            ' no longer stay checked next to it.
            For Each mymember In Me.ListViewControl.SelectedItems
                mymember.Checked = False
            Next mymember
            BlocCheckedChange = False

            ' The image index passed to AddListItem depends on whether the new member's hierarchy
            ' is in the measure dimension: 53 for measures and 34 for any other dimension.
            If oCalculatedMember.Heirarchy.DimensionType = DimensionTypeEnum.Measure Then
                lvwItem = AddListItem(oCalculatedMember.TupleCaption, oCalculatedMember, 53)
            Else
                lvwItem = AddListItem(oCalculatedMember.TupleCaption, oCalculatedMember, 34)
            End If

            ' The Tag holds the CPMember, so code reading the list item later gets the calculated
            ' member itself.
            lvwItem.Tag = oCalculatedMember

            Me.ListViewControl.Refresh()

            ' PropertyChanged is raised with the Default value and no payload, after the list has
            ' already been refreshed.
            RaiseEvent PropertyChanged(Me, QueryDesignerDataSource.PropertyEnum.Default, Nothing)

            ' An item with IndentCount above -1 is selected by index through
            ' ListViewControl_Selection. Otherwise ListViewSelectItem picks the selection.
            If (Not lvwItem Is Nothing) AndAlso (lvwItem.IndentCount > -1) Then
                ListViewControl_Selection(lvwItem.Index)
            Else
                ListViewSelectItem()
            End If

        End If

    End Sub

#End Region

#End Region

End Class

End Namespace
