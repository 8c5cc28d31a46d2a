' Button and selection handlers for a dialog that edits an inner function. The OK and Cancel
' handlers set mvarDialogOk and hide the form rather than closing it, so the form stays alive
' after it is hidden. The measure and member buttons open child dialogs and copy what the user
' picked into TextBoxMeasure or into new rows of GridMembers. Every grid change is followed by
' CheckValues. GridMembers row 0 is never treated as a member row: the member rows start at index
' 1, column 0 holds their running number and UserData holds the picked object. Validation in OK
' reads mvarParserFunction, the condition combo and the text-condition controls before
' UpdateSetFunction runs.
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.CommonDefinitions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Forms.FormBase

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class FormOlapInnerFunctionSelector
    Inherits DialogPopupBaseNoTab

    'Svojstvo za prijenos imena querry table u ContextMenu

#Region "CP Adomd Functions"

#Region "Select Function"


    ''' <summary>
    ''' While mvarFirstPass is set, the index changes raised during initial loading are ignored.
    ''' After that, SelectedFunction runs only when an item is actually selected, because
    ''' SelectedIndex is -1 when the combo is cleared.
    ''' </summary>
    Private Sub OnComboBoxFunctionSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxFunction.SelectedIndexChanged

        'First pass, skip intial on load functions selection update
        If mvarFirstPass Then
            Exit Sub
        End If

        If ComboBoxFunction.SelectedIndex >= 0 Then
            SelectedFunction()

        End If

    End Sub

#End Region

#Region "Public functon OnButtonClick events"

    ''' <summary>
    ''' Hiding instead of closing keeps the form and its state in place, while mvarDialogOk = False
    ''' tells the caller the edit was abandoned.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)

        ' The Cancel Button has been clicked so set state to false and close
        mvarDialogOk = False

        Me.Hide()

    End Sub

    ''' <summary>
    ''' Croatian help is chosen only when the resource culture name is exactly "hr-HR". A missing
    ''' culture, an empty name or any other culture all open the English topic. Any exception from
    ''' the help call is swallowed, so a help failure never disturbs the dialog.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then

                Dim currentLanguage As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString()

                If currentLanguage = "hr-HR" Then
                    HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.URL_OlapInnerFunctionSelector, LanguageEnum.Croatian)
                ElseIf currentLanguage = "" Then

                    HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.URL_OlapInnerFunctionSelector, LanguageEnum.English)

                Else
                    HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.URL_OlapInnerFunctionSelector, LanguageEnum.English)

                End If
            Else
                HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.URL_OlapInnerFunctionSelector, LanguageEnum.English)

            End If

        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)

        Dim ParameterMemberUniqueName As String = ""

        ' These two functions need exactly one level in the grid. Rows.Count < 2 means only row 0
        ' exists, so the handler returns without setting mvarDialogOk and the dialog stays open
        ' for correction.
        If CPInnerFunction.FunctionName = "DDLevel" Or CPInnerFunction.FunctionName = "ParallelPeriods" Then
            If Me.GridMembers.Rows.Count < 2 Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0027_YOU_HAVE_TO_SELECT_LEVEL, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        ' In VB, comparing a Nothing string with "" using = yields True, so the emptiness tests
        ' below do not throw when the expression is Nothing.
        ParameterMemberUniqueName = ParameterMembersExpression

        'Ispravndo za Isolate, Filter i Remove
        If (ParameterMemberUniqueName Is Nothing Or ParameterMemberUniqueName = "") AndAlso _
            cmbCondition.SelectedIndex = 6 AndAlso _
            (mvarParserFunction.FunctionName = "Remove" Or _
             mvarParserFunction.FunctionName = "Filter" Or _
             mvarParserFunction.FunctionName = "Isolate") _
             AndAlso Not CheckBoxTextCondition.Checked Then

            ' Reached when no member expression exists, condition index 6 is selected, the
            ' function is Remove, Filter or Isolate, and the text condition is off. The user is
            ' warned and mvarDialogOk is set to False, but the form is not hidden, so the user can
            ' fix the selection and press OK again.
            Dim sMessage As String = ""

            sMessage = My.Resources.CubePlayerLocalization.Z0004_SELECT_ONE_MEMBER & vbNewLine
            sMessage &= My.Resources.CubePlayerLocalization.Z0004_SELECT_ONE_MEMBER1 & vbNewLine & vbNewLine
            sMessage &= My.Resources.CubePlayerLocalization.Z0004_SELECT_ONE_MEMBER2 & vbNewLine & vbNewLine

            MessageBox.Show(sMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            mvarDialogOk = False
        Else

            'Text condition options Remove, Isolate
            If (ParameterMemberUniqueName Is Nothing Or ParameterMemberUniqueName = "") AndAlso _
                (mvarParserFunction.FunctionName = "Remove" Or _
                 mvarParserFunction.FunctionName = "Isolate") _
                 AndAlso CheckBoxTextCondition.Checked Then

                ' Only Remove and Isolate are checked here; Filter with a text condition is not.
                ' An empty text box blocks OK in the same way as the case above, leaving the form
                ' visible.
                If TextBoxTextCondition.Text.Length < 1 Then
                    MessageBox.Show("Text conditions box is empty." & vbCrLf & "When using functions with text condition options text condition box cannot be empty.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    mvarDialogOk = False
                    Exit Sub
                End If
            End If

            ' The function is updated before mvarDialogOk becomes True and the form hides, so the
            ' caller sees the finished result as soon as a modal ShowDialog returns.
            UpdateSetFunction()

            mvarDialogOk = True
            Me.Hide()

        End If

    End Sub

    ''' <summary>
    ''' Public entry for confirming from outside the form. It performs none of the grid or condition
    ''' checks of OnButtonOkClick and calls UpdateSetFunction_External instead of UpdateSetFunction.
    ''' </summary>
    Public Sub OnButtonOkClick_External(ByVal MySender As System.Object, ByVal e As System.EventArgs)

        Dim ParameterMemberUniqueName As String = ""

        ParameterMemberUniqueName = ParameterMembersExpression

        UpdateSetFunction_External()

        mvarDialogOk = True
        Me.Hide()

    End Sub

#End Region

    ''' <summary>
    ''' Holds the query table result that OnButtonSelectMeasure hands to the measure dialog.
    ''' </summary>
    Public Property QTR() As QueryContext.QueryTableResult
        Get
            Return mvarQueryTableResult
        End Get
        Set(ByVal Value As QueryContext.QueryTableResult)
            mvarQueryTableResult = Value
        End Set
    End Property
#End Region

#Region "Select Measure"

    ''' <summary>
    ''' Does nothing until a cube is assigned, because the measure dialog is built from mvarCube.
    ''' </summary>
    Private Sub OnButtonSelectMeasure(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectMeasure.Click

        If mvarCube Is Nothing Then Exit Sub

        Dim Dialog As DialogPopupSelectMeasure

        ' Create an instance of the dialog
        Dialog = New DialogPopupSelectMeasure(mvarCube)

        ' Assign the initial values
        Dialog.QueryTableResult = QTR

        Dialog.ImageList16 = ImageList16
        Dialog.ImageList16Olap = ImageList16Olap
        Dialog.InitialiseControlState(False)
        Dialog.SetButtonIcons()
        Dialog.ShowDialog(Me)

        ' Wait for it to return
        If Dialog.DialogOk AndAlso Not Dialog.Measure Is Nothing AndAlso Dialog.Measure.GetType Is GetType(Measure) Then

            ' The type tests use GetType Is, so only objects whose exact type is Measure or
            ' QueryMeasure are accepted; a subclass would fall through both branches and leave the
            ' text box unchanged. Tag keeps the picked object itself, and SetTxtValueFormats is
            ' called with the typed value.
            TextBoxMeasure.Text = DirectCast(DirectCast(Dialog.Measure, Measure), BaseMember).MemberCaption
            TextBoxMeasure.Tag = DirectCast(Dialog.Measure, Measure)
            Dim m As Measure = DirectCast(Dialog.Measure, Measure)
            SetTxtValueFormats(m)
        ElseIf Dialog.DialogOk AndAlso Not Dialog.Measure Is Nothing AndAlso Dialog.Measure.GetType Is GetType(QueryContext.QueryMeasure) Then

            ' A query measure shows its MeasureCaption, while a cube measure shows the member
            ' caption of its BaseMember view.
            TextBoxMeasure.Text = DirectCast(Dialog.Measure, QueryContext.QueryMeasure).MeasureCaption
            TextBoxMeasure.Tag = DirectCast(Dialog.Measure, QueryContext.QueryMeasure)


            Dim m As QueryContext.QueryMeasure = DirectCast(Dialog.Measure, QueryContext.QueryMeasure)
            SetTxtValueFormats(m)

        End If
        ' The child dialog is released whether or not the user confirmed, since all its results
        ' have already been copied out.
        Me.RemoveOwnedForm(Dialog)
        Dialog.Close()
        Dialog.Dispose()
        Dialog = Nothing

    End Sub

#End Region

#Region "Select Members for level of dimension"


    ''' <summary>
    ''' Adds one cube object to GridMembers through a child dialog chosen by the current function
    ''' name. DDLevel and ParallelPeriods open a level picker; all other functions open the member
    ''' picker.
    ''' </summary>
    Private Sub ButtonAddMembers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddMembers.Click

        If mvarCube Is Nothing Then Exit Sub

        Dim Dialog As DialogSelectCubeMember
        Dim MmbrTmp As Member = Nothing
        Dim LCMTmp As LocalCalculatedMember = Nothing
        Dim LCSTmp As LocalCalculatedSet = Nothing
        Dim LTmp As Level = Nothing
        Dim FN As String

        Dim SH As String = ""

        FN = CPInnerFunction.FunctionName

        Dim DialogLevel As DialogSelectDimensionLevel

        Try

            If FN = "DDLevel" Or FN = "ParallelPeriods" Then

                ' Rows.Count > 1 means a level row is already present, and these functions accept
                ' only one, so a second add is refused with a warning. NonEmpty below follows the
                ' same rule with its own message text.
                If Me.GridMembers.Rows.Count > 1 Then
                    SH = SH + My.Resources.CubePlayerLocalization.Z0027_CURRENT_FUNCTION_1 + vbNewLine
                    SH = SH + "                     " + FN + "                    " + vbNewLine
                    SH = SH + My.Resources.CubePlayerLocalization.Z0027_CURRENT_FUNCTION_4 + vbNewLine
                    MessageBox.Show(SH, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            ElseIf FN = "NonEmpty" Then

                If Me.GridMembers.Rows.Count > 1 Then
                    SH = SH + My.Resources.CubePlayerLocalization.Z0027_CURRENT_FUNCTION_1 + vbNewLine
                    SH = SH + "                     " + FN + "                    " + vbNewLine
                    SH = SH + My.Resources.CubePlayerLocalization.Z0027_CURRENT_FUNCTION_3 + vbNewLine
                    MessageBox.Show(SH, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            Dim LTmp1 As Level = Nothing

            ' Prosirenje za odredenu funkciju koja treba samo odabrani level kao argument
            ' defaultna sekvenca
            If FN = "DDLevel" Or FN = "ParallelPeriods" Then

                ' Create an instance of the dialog
                Dim dmTmp As String = ""

                ' The hierarchy comes from mvarHierarchy. If it cannot be resolved, reading
                ' Dimension throws and the outer Catch shows its generic error message.
                Dim Hr As Heirarchy = Me.Cube.GetHeirarchyFromString(mvarHierarchy)
                Dim Dim_Tmp As Dimension = Hr.Dimension

                DialogLevel = New DialogSelectDimensionLevel(mvarCube)
                DialogLevel.ImageList16 = ImageList16
                DialogLevel.ImageList16Olap = ImageList16Olap
                Try

                    ' A failure while initialising the level picker is shown to the user, but the
                    ' picker is still displayed afterwards.
                    DialogLevel.InitialiseControlState1(DirectCast(Dim_Tmp, BaseObject).UniqueName, DirectCast(Hr, BaseObject).UniqueName)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try

                DialogLevel.ShowDialog(Me)
                ' Wait for it to return
                If DialogLevel.DialogOk Then
                    LTmp1 = DialogLevel.Level
                    LTmp = DialogLevel.Level
                End If
                DialogLevel.Close()
                DialogLevel.Dispose()
                DialogLevel = Nothing

            Else

                Dim Cb1 As Cube
                Cb1 = Cube

                ' Create an instance of the dialog
                Dialog = New DialogSelectCubeMember(Cb1, FN)
                Dialog.ImageList16 = ImageList16
                Dialog.ImageList16Olap = ImageList16Olap
                Dialog.InitialiseControls()
                Dialog.SetButtonIcons()
                Dialog.ShowDialog(Me)
                ' Wait for it to return
                If Dialog.DialogOk Then
                    ' Dialog results are taken in a fixed priority: member, then local calculated
                    ' member, then local calculated set, then level. Each is read only when the
                    ' earlier ones are Nothing, so at most one of the four temporaries ends up
                    ' set.
                    MmbrTmp = Dialog.Member
                    If MmbrTmp Is Nothing Then
                        LCMTmp = Dialog.LocalCalculated_Member
                        If LCMTmp Is Nothing Then
                            LCSTmp = Dialog.LocalCalculated_Set
                            If LCSTmp Is Nothing Then
                                LTmp = Dialog.Level_Level
                            End If
                        End If
                    End If
                End If
                Me.RemoveOwnedForm(Dialog)
                Dialog.Close()
                Dialog.Dispose()
                Dialog = Nothing

            End If

            ' Each new row gets column 0 = its index, column 1 = its caption, and the object in
            ' UserData, and it becomes the current row. For example, with row 0 plus two members,
            ' Rows.Count grows from 3 to 4 and the new row 3 shows "3". CheckValues runs even when
            ' CheckHierarchyInGrid refuses the add.
            If (Not MmbrTmp Is Nothing) Then
                If Not CheckHierarchyInGrid(MmbrTmp) Then
                    With Me.GridMembers
                        .BeginUpdate()
                        .Rows.Count = .Rows.Count + 1
                        .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                        .Item(.Rows.Count - 1, 1) = CType(MmbrTmp, BaseMember).MemberCaption
                        .Rows(.Rows.Count - 1).UserData = MmbrTmp
                        .Row = .Rows.Count - 1
                        .EndUpdate()
                    End With
                End If
                CheckValues()
                Exit Sub
            End If

            ' Same row layout as above, but a local calculated member shows its Name rather than a
            ' member caption.
            If (Not LCMTmp Is Nothing) Then
                If Not CheckHierarchyInGrid(LCMTmp) Then
                    With Me.GridMembers
                        .BeginUpdate()
                        .Rows.Count = .Rows.Count + 1
                        .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                        .Item(.Rows.Count - 1, 1) = CType(LCMTmp, BaseObject).Name
                        .Rows(.Rows.Count - 1).UserData = LCMTmp
                        .Row = .Rows.Count - 1
                        .EndUpdate()
                    End With
                End If
                CheckValues()
            End If

            ' A level chosen by either dialog is added here with its Name as the caption.
            If (Not LTmp Is Nothing) Then
                If Not CheckHierarchyInGrid(LTmp) Then
                    With Me.GridMembers
                        .BeginUpdate()
                        .Rows.Count = .Rows.Count + 1
                        .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                        .Item(.Rows.Count - 1, 1) = CType(LTmp, BaseObject).Name
                        .Rows(.Rows.Count - 1).UserData = LTmp
                        .Row = .Rows.Count - 1
                        .EndUpdate()
                    End With
                End If
                CheckValues()
            End If

            ' A local calculated set is added with its Name as the caption.
            If (Not LCSTmp Is Nothing) Then
                If Not CheckHierarchyInGrid(LCSTmp) Then
                    With Me.GridMembers
                        .BeginUpdate()
                        .Rows.Count = .Rows.Count + 1
                        .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                        .Item(.Rows.Count - 1, 1) = CType(LCSTmp, BaseObject).Name
                        .Rows(.Rows.Count - 1).UserData = LCSTmp
                        .Row = .Rows.Count - 1
                        .EndUpdate()
                    End With
                End If
                CheckValues()
            End If

        Catch ex As Exception
            ' Any exception from the dialogs or grid updates ends up here with a fixed message,
            ' and no row is added.
            MessageBox.Show("Select Level - Designer", "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Removes the selected member rows and renumbers what remains.
    ''' </summary>
    Private Sub ButtonRemoveMembers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveMembers.Click

        Try
            Dim i As Integer
            Dim TopRow As Integer
            Dim BottomRow As Integer

            TopRow = Me.GridMembers.Selection.TopRow
            BottomRow = Me.GridMembers.Selection.BottomRow

            Me.GridMembers.Redraw = False

            ' Walking from BottomRow up to TopRow means each removal only shifts rows that were
            ' already visited. For a selection of rows 2–4, rows 4, 3 and 2 are removed in turn;
            ' going downward would skip rows as later indexes shifted.
            For i = BottomRow To TopRow Step -1

                With Me.GridMembers

                    ' Row 0 and rows without UserData are never removed. Only rows whose UserData
                    ' has exactly one of the six listed types (Member, RangeMember,
                    ' LocalCalculatedSet, CPMember, Level or LocalCalculatedMember) are deleted;
                    ' any other type is left in place.
                    If i > 0 AndAlso Not .Rows(i).UserData Is Nothing Then
                        Select Case .Rows(i).UserData.GetType Is GetType(Member)
                            Case True
                                .RemoveItem(i)
                            Case Else
                                Select Case .Rows(i).UserData.GetType Is GetType(RangeMember)
                                    Case True
                                        .RemoveItem(i)
                                    Case Else
                                        Select Case .Rows(i).UserData.GetType Is GetType(LocalCalculatedSet)
                                            Case True
                                                .RemoveItem(i)
                                            Case Else
                                                Select Case .Rows(i).UserData.GetType Is GetType(CPMember)
                                                    Case True
                                                        .RemoveItem(i)
                                                    Case Else

                                                        Select Case .Rows(i).UserData.GetType Is GetType(Level)
                                                            Case True
                                                                .RemoveItem(i)
                                                            Case Else
                                                                Select Case .Rows(i).UserData.GetType Is GetType(LocalCalculatedMember)
                                                                    Case True
                                                                        .RemoveItem(i)
                                                                End Select
                                                        End Select
                                                End Select
                                        End Select
                                End Select
                        End Select
                    End If

                End With

            Next

            ' Rewrites the column 0 numbers so they stay consecutive from 1. For example, after
            ' removing row 2 of rows 1–3, the remaining rows read 1 and 2.
            If Me.GridMembers.Rows.Count > 0 Then
                Dim ct As Integer
                For ct = 1 To Me.GridMembers.Rows.Count - 1
                    Me.GridMembers.Item(ct, 0) = CStr(ct)
                Next
            End If

            Me.GridMembers.Redraw = True

        Catch ex As Exception

        End Try

        ' Sits outside the Try, so CheckValues runs even when removal threw an exception.
        CheckValues()

    End Sub


#End Region

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarCube
        End Get
    End Property

    ''' <summary>
    ''' Both branches return mvarParserFunction, so the result is simply that field, or Nothing when
    ''' none is set.
    ''' </summary>
    Public ReadOnly Property CPInnerFunction() As CPInnerFunction
        Get
            If mvarParserFunction Is Nothing Then
                Return Nothing
            Else
                Return mvarParserFunction
            End If
        End Get
    End Property


    Public Property FunctionHelperString() As String
        Get
            Return mvarFunctionHelperString
        End Get
        Set(ByVal value As String)
            mvarFunctionHelperString = value
        End Set
    End Property

#Region " Windows Form Designer generated code "

#End Region

End Class
End Namespace
