' Turns the current list-view selection into a new calculated set and adds it back to the list as
' a new entry. A left mouse-up on the menu clears the shared MDX fields MyMDXx, WithMDXx and
' OperatorMDX, checks the selected hierarchies, and for a multi-selection first asks for a
' combining operator. It then branches on the exact runtime type of mvarSelectedItem and builds a
' starting set expression, from ReturnMDXset for several items or from the item itself for one,
' which the user edits in DialogCalculatedSetEditor. The accepted set is written into the CPMember
' returned by CheckCPmember, and the shared tail of the handler adds that member to the list,
' raises PropertyChanged and selects it.
#Region " Imports "
Imports System

Imports GarroTix.Forms
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd


#End Region

Namespace Controls.MSOlap80.InteropAdomd

#Region "CParent"

  Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region " Event Handlers "

    ''' <summary>
    ''' Handles MouseUp, which fires for any mouse button, so the first check filters the button.
    ''' Each step the user cancels, or that throws, leaves through Exit Sub or a Catch block before
    ''' any list item is added.
    ''' </summary>
    Private Sub OnMenuCreateSet1(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuCreateSet1.MouseUp

      ' Right and middle releases are ignored, so only a left-button release on the menu starts
      ' set creation.
      If e.Button <> MouseButtons.Left Then Exit Sub

      ' mvarSelectedItem drives the whole type dispatch below, so with no selected object there is
      ' nothing to build a set from.
      If mvarSelectedItem Is Nothing Then
        Exit Sub
      End If

      ' The three MDX fields belong to the class, so they are cleared before use. Otherwise text
      ' from a previous run would carry over, for example into the header prefixing of MyMDXx or
      ' the WithMDXx concatenation in the range and time branches.
      MyMDXx = ""

      WithMDXx = ""

      OperatorMDX = ""

      ' A selection that fails LvCheckHierarchies is rejected before any dialog opens. The warning
      ' joins two localized resource strings, each followed by a period, with a line break between
      ' them.
      If LvCheckHierarchies(ListViewControl.SelectedItems) = False Then
        System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z0053_ONE_HIERARCHY_ONLY & "." & vbCrLf & _
          My.Resources.CubePlayerLocalization.Z0053_ONE_HIERARCHY_ONLY_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Exit Sub
      End If

      ' ItemNewPM receives the list item created at the end. StoreNewCPMember is the member built
      ' from the selected object in each branch. CloneNewCPMember is what CheckCPmember returns
      ' for it and what is finally added; it stays Nothing on cancel, on failure or for an
      ' unhandled type, which is what the final If tests.
      Dim ItemNewPM As ListViewItem
      Dim StoreNewCPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing
      Dim CloneNewCPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing
      Dim CloneMirrorCPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing

      Dim DialogCalculatedSet As DialogCalculatedSetEditor
      Dim ObjLocalCalcSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet
      ' The header is an opening brace plus vbCrLf, three characters in all, and the footer is a
      ' closing brace. The multi-selection paths wrap MyMDXx in them.
      Dim NewSetExpression As String = "{" & vbCrLf
      Dim NewSetExpressionFooter As String = "}"
      Dim NewSubTupleExpression As String = ""
      Dim SetName As String = ""
      Dim StrOverrideTo As String = ""

      ' StrOverrideTo is appended only in the Heirarchy and Level branches for a single selection.
      ' IsAllMember chooses between the .AllMembers and .Members MDX functions.
      If IsAllMember = True Then
        StrOverrideTo = ".AllMembers"
      Else
        StrOverrideTo = ".Members"
      End If

      ' Only a multi-selection needs an operator, since a single item becomes the set expression
      ' directly.
      If ListViewControl.SelectedItems.Count > 1 Then

        ' OkMojFormat stays False unless the form reports DialogOk, and it decides the early exit
        ' that runs only after the form is disposed.
        Dim OkMojFormat As Boolean = False
        ' The operator form is built in "SET" mode with an empty second argument. It receives the
        ' control's image lists before SetButtonIcons, so the icons exist when the form is shown.
        Dim FormSelectOperator As New FormSelectOperator_New("SET", "")
        FormSelectOperator.ImageList16 = Me.ImageList16
        FormSelectOperator.ImageList16Olap = Me.ImageList16Olap
        FormSelectOperator.SetButtonIcons()
        ' The modal dialog is owned by CPParentForm when one is set and by this control otherwise.
        ' After it returns, the dialog is sent back and the owner raised; every dialog in this
        ' handler follows this pattern.
        If CPParentForm Is Nothing = False Then
          FormSelectOperator.ShowDialog(CPParentForm)
          FormSelectOperator.SendToBack()
          CPParentForm.BringToFront()
        Else
          FormSelectOperator.ShowDialog(Me)
          FormSelectOperator.SendToBack()
          Me.BringToFront()
        End If
        ' The chosen format is stored in OperatorMDX, the shared field cleared above. This happens
        ' before ReturnMDXset is called in the type branches.
        If FormSelectOperator.DialogOk = True Then
          OkMojFormat = True
          NewSubTupleExpression = FormSelectOperator.MojFormat
          OperatorMDX = NewSubTupleExpression
        End If

        ' The form is closed and disposed whether or not it was confirmed, so the cancel exit
        ' below leaves no dialog behind.
        FormSelectOperator.Close()
        FormSelectOperator.Dispose()
        FormSelectOperator = Nothing

        ' Cancelling the operator choice ends the handler with nothing created.
        If OkMojFormat = False Then Exit Sub
      End If

      ' HType is always True, so each condition below reduces to an exact runtime type test.
      ' GetType Is compares types exactly, so a subclass of a listed type matches no branch and is
      ' handled like an unknown type.
      Dim HType As Boolean = True
      If HType = (mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)) Then
        Try
          ' For a CPMember selection, the selected object itself becomes the source member passed
          ' to CheckCPmember later.
          StoreNewCPMember = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)

          'count the Mirror Member's Tuple (TupleMembersUn)
          Dim mirror As Object
          ' The CType to IHierarchy throws InvalidCastException if the object does not implement
          ' it. The Catch below then shows the message and leaves CloneNewCPMember as Nothing.
          mirror = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          Dim MirrorMember As Object = Nothing

          Dim MirrorIsMeasureEtc As Boolean = False
          Dim MirrorHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = CType(mirror, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          ' With several items, the set text comes from ReturnMDXset, called after OperatorMDX has
          ' been filled; a single item supplies its own unique name.
          If ListViewControl.SelectedItems.Count > 1 Then
            ReturnMDXset()

            ' The code prefixes the header, drops the last three characters, then appends the
            ' footer, so whatever three characters MyMDXx ends with are cut. Traced: a
            ' 20-character MyMDXx becomes 23 with the header, 20 after the cut and 21 with the
            ' footer. An empty MyMDXx gives 3 characters, then 0, so the result is only "}".
            MyMDXx = NewSetExpression & MyMDXx
            MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
            MyMDXx = MyMDXx & NewSetExpressionFooter

            ' The last two characters of WithMDXx are removed only when it is longer than three
            ' characters. A value of three characters or fewer is kept unchanged.
            If WithMDXx <> "" AndAlso WithMDXx.Length > 3 Then
              WithMDXx = WithMDXx.Substring(0, WithMDXx.Length - 2)
            End If

          Else
            ' For one item, the set expression is just the object's unique name. Its WITH-member
            ' text is copied to WithMDXx only when non-empty; otherwise WithMDXx stays "" and the
            ' tail appends nothing.
            MyMDXx = CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).UniqueName
            If CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).WithMemberExpression <> "" Then
              WithMDXx = CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).WithMemberExpression
            End If
          End If

          ' Pipe characters in the expression become line breaks before it reaches the editor, so
          ' "A|B" appears there on two lines.
          MyMDXx = Replace(MyMDXx, "|", vbCrLf)

          ObjLocalCalcSet = Nothing
          ' The suggested name is the caption with every "||" removed, wrapped in parentheses and
          ' followed by NewSet. For example, a caption "Store||Sales" gives "(StoreSales)NewSet".
          SetName = "(" & Replace(CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement).Caption, "||", "") & ")" & "NewSet"
          ' The editor receives the hierarchy's Heirarchy object, the suggested name and the
          ' prepared expression. InitialiseControlState runs after the image lists are set and
          ' before ShowDialog.
          DialogCalculatedSet = New DialogCalculatedSetEditor(MirrorHeirarchy.Heirarchy, SetName, MyMDXx)

          With DialogCalculatedSet
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap

            .InitialiseControlState()

            If CPParentForm Is Nothing = False Then
              .ShowDialog(CPParentForm)
              .SendToBack()
              CPParentForm.BringToFront()
            Else
              .ShowDialog(Me)
              .SendToBack()
              Me.BringToFront()
            End If

            ' Only a confirmed dialog yields a LocalCalculatedSet, and the reference is taken
            ' before Close and Dispose run below.
            If DialogCalculatedSet Is Nothing = False AndAlso DialogCalculatedSet.DialogOk = True Then
              ObjLocalCalcSet = DialogCalculatedSet.LocalCalculatedSet
            End If

            ' The editor is closed and disposed after its result is read, then the variable is
            ' cleared; every branch repeats this sequence.
            .Close()
            .Dispose()
          End With
          DialogCalculatedSet = Nothing

          ' Nothing here means the editor was cancelled, so the handler ends without touching the
          ' list.
          If ObjLocalCalcSet Is Nothing Then Exit Sub

          ' CheckCPmember may return Nothing, in which case no item is added.
          CloneNewCPMember = CheckCPmember(StoreNewCPMember)
          If CloneNewCPMember Is Nothing Then Exit Sub

          ' The returned member is marked cpPBWithMemberSet. Its Name and TupleCaption come from
          ' the set's Name, TupleMembersUN from its UniqueName, and TupleWithMemberExpression from
          ' its WITH expression; the tail later appends WithMDXx to that last field.
          CloneNewCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.cpPBWithMemberSet
          CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleCaption = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleMembersUN = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
          CloneNewCPMember.TupleWithMemberExpression = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithMemberExpression

        Catch ex As Exception
          ' Clearing the member here makes the final block skip, so a failure at any step only
          ' shows the exception message.
          CloneNewCPMember = Nothing
          System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

      ElseIf (HType = (mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member))) Then
        Try
          Dim BaseMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
          ' A plain Member is wrapped in a new CPMember built with two True flags; unlike the
          ' CPMember branch, the selected object is not reused.
          StoreNewCPMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(BaseMember, True, True)

          ' The inner Try catches errors from the set-building steps. The outer Catch handles
          ' errors raised while converting the Member or constructing the CPMember.
          If True Then

            Try

              'count the Mirror Member's Tuple (TupleMembersUn)
              Dim mirror As Object
              mirror = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

              Dim MirrorMember As Object = Nothing

              Dim MirrorIsMeasureEtc As Boolean = False
              Dim MirrorHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = CType(mirror, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

              ' Unlike the other branches, a multi-selection here leaves WithMDXx untrimmed, and a
              ' single selection does not copy the object's WITH-member text. Any WithMDXx
              ' therefore comes only from ReturnMDXset.
              If ListViewControl.SelectedItems.Count > 1 Then
                ReturnMDXset()

                MyMDXx = NewSetExpression & MyMDXx
                MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
                MyMDXx = MyMDXx & NewSetExpressionFooter
              Else
                MyMDXx = CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).UniqueName
              End If


              MyMDXx = Replace(MyMDXx, "|", vbCrLf)

              ObjLocalCalcSet = Nothing
              ' The suggested name ends in ".Aggregate" rather than NewSet.
              SetName = "(" & Replace(CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement).Caption, "||", "") & ")" & ".Aggregate"
              DialogCalculatedSet = New DialogCalculatedSetEditor(MirrorHeirarchy.Heirarchy, SetName, MyMDXx)

              With DialogCalculatedSet
                .ImageList16 = Me.ImageList16
                .ImageList16Olap = Me.ImageList16Olap

                .InitialiseControlState()

                If CPParentForm Is Nothing = False Then
                  .ShowDialog(CPParentForm)
                  .SendToBack()
                  CPParentForm.BringToFront()
                Else
                  .ShowDialog(Me)
                  .SendToBack()
                  Me.BringToFront()
                End If

                If DialogCalculatedSet Is Nothing = False AndAlso DialogCalculatedSet.DialogOk = True Then
                  ObjLocalCalcSet = DialogCalculatedSet.LocalCalculatedSet
                End If

                .Close()
                .Dispose()
              End With
              DialogCalculatedSet = Nothing

              If ObjLocalCalcSet Is Nothing Then Exit Sub

              CloneNewCPMember = CheckCPmember(StoreNewCPMember)
              If CloneNewCPMember Is Nothing Then Exit Sub

              ' The flags are combined with Or, so this member carries both cpPBWithMemberSet and
              ' cpPBAggFunction; every other branch sets cpPBWithMemberSet alone.
              CloneNewCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.cpPBWithMemberSet Or GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.cpPBAggFunction
              CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
              CloneNewCPMember.TupleCaption = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
              CloneNewCPMember.TupleMembersUN = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
              CloneNewCPMember.TupleWithMemberExpression = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithMemberExpression

            Catch ex As Exception
              CloneNewCPMember = Nothing
              System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

          End If

        Catch ex As Exception
          CloneNewCPMember = Nothing
          System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

      ElseIf (HType = (mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember))) Then
        Dim TestRangeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
        ' ResetToolTip runs on the range member before its CPMember is built. It sits outside the
        ' Try, so an exception there is not caught by this branch.
        TestRangeMember.ResetToolTip()

        Try
          ' CreateCPRangeMember builds the source member. For a single selection, its
          ' TupleMembersUN and TupleWithMemberExpression seed the expression, rather than the
          ' object's unique name.
          StoreNewCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPRangeMember(TestRangeMember)

          'count the Mirror Member's Tuple (TupleMembersUn)
          Dim mirror As Object
          mirror = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          Dim MirrorMember As Object = Nothing

          Dim MirrorIsMeasureEtc As Boolean = False
          Dim MirrorHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = CType(mirror, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          If ListViewControl.SelectedItems.Count > 1 Then
            ReturnMDXset()

            MyMDXx = NewSetExpression & MyMDXx
            MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
            MyMDXx = MyMDXx & NewSetExpressionFooter

            If WithMDXx <> "" AndAlso WithMDXx.Length > 3 Then
              WithMDXx = WithMDXx.Substring(0, WithMDXx.Length - 2)
            End If
          Else

            MyMDXx = StoreNewCPMember.TupleMembersUN
            ' WithMDXx was cleared at the top, so this concatenation leaves it equal to the
            ' created member's WITH-member text.
            WithMDXx = WithMDXx & StoreNewCPMember.TupleWithMemberExpression
          End If

          MyMDXx = Replace(MyMDXx, "|", vbCrLf)

          ' The suggested name uses the range member's own Caption with "||" removed, and ends in
          ' NewSet.
          ObjLocalCalcSet = Nothing
          If TestRangeMember.DefaultAction = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod.CPOption.cpParallelPeriod_LParen_ Then
            SetName = "(" & Replace(TestRangeMember.Caption, "||", "") & ")" & "NewSet"
          Else
            SetName = "(" & Replace(TestRangeMember.Caption, "||", "") & ")" & "NewSet"
          End If
          ' From here on, the editor, the cancel checks and the member update match the first
          ' branch.
          DialogCalculatedSet = New DialogCalculatedSetEditor(MirrorHeirarchy.Heirarchy, SetName, MyMDXx)

          With DialogCalculatedSet
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap

            .InitialiseControlState()

            If CPParentForm Is Nothing = False Then
              .ShowDialog(CPParentForm)
              .SendToBack()
              CPParentForm.BringToFront()
            Else
              .ShowDialog(Me)
              .SendToBack()
              Me.BringToFront()
            End If

            If DialogCalculatedSet Is Nothing = False AndAlso DialogCalculatedSet.DialogOk = True Then
              ObjLocalCalcSet = DialogCalculatedSet.LocalCalculatedSet
            End If

            .Close()
            .Dispose()
          End With
          DialogCalculatedSet = Nothing

          If ObjLocalCalcSet Is Nothing Then Exit Sub

          CloneNewCPMember = CheckCPmember(StoreNewCPMember)
          If CloneNewCPMember Is Nothing Then Exit Sub

          CloneNewCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.cpPBWithMemberSet
          CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleCaption = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleMembersUN = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
          CloneNewCPMember.TupleWithMemberExpression = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithMemberExpression

        Catch ex As Exception
          CloneNewCPMember = Nothing
          System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

      ElseIf (HType = (mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember))) Then
        Dim TestTimeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
        ' The time member follows the same steps as the range member: ResetToolTip before the Try,
        ' then CreateCPTimeMember builds the source member.
        TestTimeMember.ResetToolTip()

        Try
          StoreNewCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPTimeMember(TestTimeMember)

          'count the Mirror Member's Tuple (TupleMembersUn)
          Dim mirror As Object
          mirror = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          Dim MirrorMember As Object = Nothing

          Dim MirrorIsMeasureEtc As Boolean = False
          Dim MirrorHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = CType(mirror, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          If ListViewControl.SelectedItems.Count > 1 Then
            ReturnMDXset()

            MyMDXx = NewSetExpression & MyMDXx
            MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
            MyMDXx = MyMDXx & NewSetExpressionFooter

            If WithMDXx <> "" AndAlso WithMDXx.Length > 3 Then
              WithMDXx = WithMDXx.Substring(0, WithMDXx.Length - 2)
            End If
          Else

            ' As for range members, the created member's tuple unique name and WITH-member text
            ' seed the single-item expression.
            MyMDXx = StoreNewCPMember.TupleMembersUN
            WithMDXx = WithMDXx & StoreNewCPMember.TupleWithMemberExpression
          End If

          MyMDXx = Replace(MyMDXx, "|", vbCrLf)

          ObjLocalCalcSet = Nothing
          If TestTimeMember.DefaultAction = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod.CPOption.cpParallelPeriod_LParen_ Then
            SetName = "(" & Replace(TestTimeMember.Caption, "||", "") & ")" & "NewSet"
          Else
            SetName = "(" & Replace(TestTimeMember.Caption, "||", "") & ")" & "NewSet"
          End If
          DialogCalculatedSet = New DialogCalculatedSetEditor(MirrorHeirarchy.Heirarchy, SetName, MyMDXx)

          With DialogCalculatedSet
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap

            .InitialiseControlState()

            If CPParentForm Is Nothing = False Then
              .ShowDialog(CPParentForm)
              .SendToBack()
              CPParentForm.BringToFront()
            Else
              .ShowDialog(Me)
              .SendToBack()
              Me.BringToFront()
            End If

            If DialogCalculatedSet Is Nothing = False AndAlso DialogCalculatedSet.DialogOk = True Then
              ObjLocalCalcSet = DialogCalculatedSet.LocalCalculatedSet
            End If

            .Close()
            .Dispose()
          End With
          DialogCalculatedSet = Nothing

          If ObjLocalCalcSet Is Nothing Then Exit Sub

          CloneNewCPMember = CheckCPmember(StoreNewCPMember)
          If CloneNewCPMember Is Nothing Then Exit Sub

          CloneNewCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.cpPBWithMemberSet
          CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleCaption = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleMembersUN = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
          CloneNewCPMember.TupleWithMemberExpression = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithMemberExpression

        Catch ex As Exception
          CloneNewCPMember = Nothing
          System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

      ElseIf (HType = (mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy))) Then
        Dim TestHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)

        Try
          ' CreateLevel receives IsAllMember, the same flag that chose StrOverrideTo.
          StoreNewCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateLevel(TestHeirarchy, IsAllMember)

          Dim mirror As Object
          mirror = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          Dim MirrorMember As Object = Nothing

          Dim MirrorIsMeasureEtc As Boolean = False
          Dim MirrorHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = CType(mirror, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          If ListViewControl.SelectedItems.Count > 1 Then
            ReturnMDXset()

            MyMDXx = NewSetExpression & MyMDXx
            MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
            MyMDXx = MyMDXx & NewSetExpressionFooter

            If WithMDXx <> "" AndAlso WithMDXx.Length > 3 Then
              WithMDXx = WithMDXx.Substring(0, WithMDXx.Length - 2)
            End If
          Else
            ' A single hierarchy becomes its unique name plus the member function. For example,
            ' "[Store]" turns into "[Store].AllMembers" when IsAllMember is True and
            ' "[Store].Members" otherwise.
            MyMDXx = CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).UniqueName & StrOverrideTo
          End If

          MyMDXx = Replace(MyMDXx, "|", vbCrLf)

          ObjLocalCalcSet = Nothing
          SetName = "(" & Replace(CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement).Caption, "||", "") & ")" & "NewSet"
          DialogCalculatedSet = New DialogCalculatedSetEditor(MirrorHeirarchy.Heirarchy, SetName, MyMDXx)

          With DialogCalculatedSet
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap

            .InitialiseControlState()

            If CPParentForm Is Nothing = False Then
              .ShowDialog(CPParentForm)
              .SendToBack()
              CPParentForm.BringToFront()
            Else
              .ShowDialog(Me)
              .SendToBack()
              Me.BringToFront()
            End If

            If DialogCalculatedSet Is Nothing = False AndAlso DialogCalculatedSet.DialogOk = True Then
              ObjLocalCalcSet = DialogCalculatedSet.LocalCalculatedSet
            End If

            .Close()
            .Dispose()
          End With
          DialogCalculatedSet = Nothing

          If ObjLocalCalcSet Is Nothing Then Exit Sub

          CloneNewCPMember = CheckCPmember(StoreNewCPMember)
          If CloneNewCPMember Is Nothing Then Exit Sub

          CloneNewCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.cpPBWithMemberSet
          CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleCaption = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleMembersUN = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
          CloneNewCPMember.TupleWithMemberExpression = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithMemberExpression

        Catch ex As Exception
          CloneNewCPMember = Nothing
          System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

      ElseIf HType = (mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)) Then
        Dim TestLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)

        Try
          ' A Level is handled like a hierarchy: CreateLevel is called with IsAllMember, and a
          ' single item becomes its unique name plus StrOverrideTo.
          StoreNewCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateLevel(TestLevel, IsAllMember)

          Dim mirror As Object
          mirror = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          Dim MirrorMember As Object = Nothing

          Dim MirrorIsMeasureEtc As Boolean = False
          Dim MirrorHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = CType(mirror, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          If ListViewControl.SelectedItems.Count > 1 Then
            ReturnMDXset()

            MyMDXx = NewSetExpression & MyMDXx
            MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
            MyMDXx = MyMDXx & NewSetExpressionFooter

            If WithMDXx <> "" AndAlso WithMDXx.Length > 3 Then
              WithMDXx = WithMDXx.Substring(0, WithMDXx.Length - 2)
            End If
          Else
            MyMDXx = CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).UniqueName & StrOverrideTo
          End If

          MyMDXx = Replace(MyMDXx, "|", vbCrLf)

          ObjLocalCalcSet = Nothing
          SetName = "(" & Replace(CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement).Caption, "||", "") & ")" & "NewSet"
          DialogCalculatedSet = New DialogCalculatedSetEditor(MirrorHeirarchy.Heirarchy, SetName, MyMDXx)

          With DialogCalculatedSet
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap

            .InitialiseControlState()

            If CPParentForm Is Nothing = False Then
              .ShowDialog(CPParentForm)
              .SendToBack()
              CPParentForm.BringToFront()
            Else
              .ShowDialog(Me)
              .SendToBack()
              Me.BringToFront()
            End If

            If DialogCalculatedSet Is Nothing = False AndAlso DialogCalculatedSet.DialogOk = True Then
              ObjLocalCalcSet = DialogCalculatedSet.LocalCalculatedSet
            End If

            .Close()
            .Dispose()
          End With
          DialogCalculatedSet = Nothing

          If ObjLocalCalcSet Is Nothing Then Exit Sub

          CloneNewCPMember = CheckCPmember(StoreNewCPMember)
          If CloneNewCPMember Is Nothing Then Exit Sub

          CloneNewCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.cpPBWithMemberSet
          CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleCaption = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleMembersUN = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
          CloneNewCPMember.TupleWithMemberExpression = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithMemberExpression

        Catch ex As Exception
          CloneNewCPMember = Nothing
          System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

      ElseIf HType = (mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)) Then
        Dim TestLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)

        Try
          ' A CPLevel also goes through CreateLevel. A single selection, however, uses its plain
          ' unique name and copies its WITH-member text, as in the CPMember branch.
          StoreNewCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateLevel(TestLevel, IsAllMember)

          Dim mirror As Object
          mirror = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          Dim MirrorMember As Object = Nothing

          Dim MirrorIsMeasureEtc As Boolean = False
          Dim MirrorHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = CType(mirror, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          If ListViewControl.SelectedItems.Count > 1 Then
            ReturnMDXset()

            MyMDXx = NewSetExpression & MyMDXx
            MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
            MyMDXx = MyMDXx & NewSetExpressionFooter

            If WithMDXx <> "" AndAlso WithMDXx.Length > 3 Then
              WithMDXx = WithMDXx.Substring(0, WithMDXx.Length - 2)
            End If
          Else
            MyMDXx = CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).UniqueName
            If CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).WithMemberExpression <> "" Then
              WithMDXx = CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).WithMemberExpression
            End If
          End If

          MyMDXx = Replace(MyMDXx, "|", vbCrLf)

          ObjLocalCalcSet = Nothing
          SetName = "(" & Replace(CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement).Caption, "||", "") & ")" & "NewSet"
          DialogCalculatedSet = New DialogCalculatedSetEditor(MirrorHeirarchy.Heirarchy, SetName, MyMDXx)

          With DialogCalculatedSet
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap

            .InitialiseControlState()

            If CPParentForm Is Nothing = False Then
              .ShowDialog(CPParentForm)
              .SendToBack()
              CPParentForm.BringToFront()
            Else
              .ShowDialog(Me)
              .SendToBack()
              Me.BringToFront()
            End If

            If DialogCalculatedSet Is Nothing = False AndAlso DialogCalculatedSet.DialogOk = True Then
              ObjLocalCalcSet = DialogCalculatedSet.LocalCalculatedSet
            End If

            .Close()
            .Dispose()
          End With
          DialogCalculatedSet = Nothing

          If ObjLocalCalcSet Is Nothing Then Exit Sub

          CloneNewCPMember = CheckCPmember(StoreNewCPMember)
          If CloneNewCPMember Is Nothing Then Exit Sub

          CloneNewCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.cpPBWithMemberSet
          CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleCaption = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleMembersUN = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
          CloneNewCPMember.TupleWithMemberExpression = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithMemberExpression

        Catch ex As Exception
          CloneNewCPMember = Nothing
          System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

      ElseIf (HType = (mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember))) Then

        Try
          Dim TestLCM As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
          ' A LocalCalculatedMember is passed to CreateCPMemberLCM through its IHierarchy
          ' interface.
          StoreNewCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPMemberLCM(CType(TestLCM, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy))

          'count the Mirror Member's Tuple (TupleMembersUn)
          Dim mirror As Object
          mirror = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          Dim MirrorMember As Object = Nothing

          Dim MirrorIsMeasureEtc As Boolean = False
          Dim MirrorHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = CType(mirror, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          If ListViewControl.SelectedItems.Count > 1 Then
            ReturnMDXset()

            MyMDXx = NewSetExpression & MyMDXx
            MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
            MyMDXx = MyMDXx & NewSetExpressionFooter

            If WithMDXx <> "" AndAlso WithMDXx.Length > 3 Then
              WithMDXx = WithMDXx.Substring(0, WithMDXx.Length - 2)
            End If
          Else
            MyMDXx = CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).UniqueName
            If CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).WithMemberExpression <> "" Then
              WithMDXx = CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).WithMemberExpression
            End If
          End If

          MyMDXx = Replace(MyMDXx, "|", vbCrLf)

          ObjLocalCalcSet = Nothing
          SetName = "(" & Replace(CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement).Caption, "||", "") & ")" & "NewSet"
          DialogCalculatedSet = New DialogCalculatedSetEditor(MirrorHeirarchy.Heirarchy, SetName, MyMDXx)

          With DialogCalculatedSet
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap

            .InitialiseControlState()

            If CPParentForm Is Nothing = False Then
              .ShowDialog(CPParentForm)
              .SendToBack()
              CPParentForm.BringToFront()
            Else
              .ShowDialog(Me)
              .SendToBack()
              Me.BringToFront()
            End If

            If DialogCalculatedSet Is Nothing = False AndAlso DialogCalculatedSet.DialogOk = True Then
              ObjLocalCalcSet = DialogCalculatedSet.LocalCalculatedSet
            End If

            .Close()
            .Dispose()
          End With
          DialogCalculatedSet = Nothing

          If ObjLocalCalcSet Is Nothing Then Exit Sub

          CloneNewCPMember = CheckCPmember(StoreNewCPMember)
          If CloneNewCPMember Is Nothing Then Exit Sub

          CloneNewCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.cpPBWithMemberSet
          CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleCaption = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleMembersUN = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
          CloneNewCPMember.TupleWithMemberExpression = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithMemberExpression

        Catch ex As Exception
          CloneNewCPMember = Nothing
          System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

      ElseIf (HType = (mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet))) Then

        Try
          Dim TestLocalCalculatedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
          ' CreateCPSet receives the selected set, IsAllMember and Nothing as its third argument.
          StoreNewCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPSet(TestLocalCalculatedSet, IsAllMember, Nothing)

          'count the Mirror Member's Tuple (TupleMembersUn)
          Dim mirror As Object
          mirror = CType(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          Dim MirrorMember As Object = Nothing

          Dim MirrorIsMeasureEtc As Boolean = False
          Dim MirrorHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = CType(mirror, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)

          If ListViewControl.SelectedItems.Count > 1 Then
            ReturnMDXset()

            MyMDXx = NewSetExpression & MyMDXx
            MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
            MyMDXx = MyMDXx & NewSetExpressionFooter

            If WithMDXx <> "" AndAlso WithMDXx.Length > 3 Then
              WithMDXx = WithMDXx.Substring(0, WithMDXx.Length - 2)
            End If
          Else

            MyMDXx = CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).UniqueName
            If CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).WithMemberExpression <> "" Then
              WithMDXx = CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).WithMemberExpression
            End If
          End If

          MyMDXx = Replace(MyMDXx, "|", vbCrLf)

          ObjLocalCalcSet = Nothing
          ' Unlike the other branches, the suggested name comes from the object's Name through
          ' IBaseObject, not its Caption. It also ends in ".NewSet", with a dot.
          SetName = "(" & Replace(CType(MirrorHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject).Name, "||", "") & ")" & ".NewSet"
          DialogCalculatedSet = New DialogCalculatedSetEditor(MirrorHeirarchy.Heirarchy, SetName, MyMDXx)

          With DialogCalculatedSet
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap

            .InitialiseControlState()

            If CPParentForm Is Nothing = False Then
              .ShowDialog(CPParentForm)
              .SendToBack()
              CPParentForm.BringToFront()
            Else
              .ShowDialog(Me)
              .SendToBack()
              Me.BringToFront()
            End If

            If DialogCalculatedSet Is Nothing = False AndAlso DialogCalculatedSet.DialogOk = True Then
              ObjLocalCalcSet = DialogCalculatedSet.LocalCalculatedSet
            End If

            .Close()
            .Dispose()
          End With
          DialogCalculatedSet = Nothing

          If ObjLocalCalcSet Is Nothing Then Exit Sub

          CloneNewCPMember = CheckCPmember(StoreNewCPMember)
          If CloneNewCPMember Is Nothing Then Exit Sub

          CloneNewCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.cpPBWithMemberSet
          CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleCaption = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
          CloneNewCPMember.TupleMembersUN = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
          CloneNewCPMember.TupleWithMemberExpression = CType(ObjLocalCalcSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithMemberExpression

        Catch ex As Exception
          CloneNewCPMember = Nothing
          System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

      ElseIf (HType = (mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet))) Then

      End If

      ' Reached after every branch. CloneNewCPMember is still Nothing when the selected type
      ' matched no branch, or matched NamedSet, whose branch does nothing, so in those cases no
      ' item is added.
      If CloneNewCPMember Is Nothing = False Then

        If WithMDXx <> "" Then
          ' The gathered WITH-member text is joined to the member's own with " | ", so "X" and "Y"
          ' give "X | Y". The pipe is the same separator that was turned into line breaks before
          ' editing.
          CloneNewCPMember.TupleWithMemberExpression &= " | " & WithMDXx
        End If

        ' BlocCheckedChange is True only while the source items are unchecked, bracketing these
        ' programmatic checkbox changes before the new item is added.
        BlocCheckedChange = True
        For Each lv As ListViewItem In ListViewControl.SelectedItems
          lv.Checked = False
        Next
        BlocCheckedChange = False

        ' Measure-dimension members get a different image index from other members; AddListItem
        ' receives the caption and the member object.
        If CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.msmMeasure Then
          ItemNewPM = Me.AddListItem(CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).Caption, CloneNewCPMember, 53)
        Else
          ItemNewPM = Me.AddListItem(CType(CloneNewCPMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).Caption, CloneNewCPMember, 42)
        End If

        ItemNewPM.Tag = CloneNewCPMember

        ' Listeners are told through Ev_CPMemberUpdate after the item is in the list and its Tag
        ' is set, and before the list is refreshed.
        RaiseEvent PropertyChanged(Me, PropertyEnum.Ev_CPMemberUpdate, Nothing)

        ListViewControl.Refresh()

        ' The new item is selected by index only when it exists and its IndentCount is not
        ' negative; otherwise ListViewSelectItem is called instead.
        If ItemNewPM Is Nothing = False AndAlso ItemNewPM.IndentCount > -1 Then
          ListViewControl_Selection(ItemNewPM.Index)
        Else
          ListViewSelectItem()
        End If

      End If

    End Sub


#End Region

  End Class

#End Region

End Namespace
