' Handles the buttons and function combo of the OLAP function-selection dialog, and parses
' function parameters passed in from outside. OK and its external variant refuse to finish while
' no member expression exists and the condition combo is at index 6; otherwise they write the
' edited function back and hide the form, with mvarDialogOk recording the outcome for the caller.
' The measure and member buttons open child dialogs and copy the result either into TextBoxMeasure
' (caption in Text, the Measure in Tag, value formats on txtValue) or into new GridMembers rows
' whose UserData keeps the chosen object. Adding and removing grid rows each end with CheckValues.
' Cube, QTR and ParserFunction expose backing fields that the handlers share.
Option Strict On
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapFunctionSelector
	Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

	''' <summary>
	''' Splits Parameter on "||" and routes each token by its prefix. For example
	''' "€MEASURES€[Measures].[Sales]||€VALUE€12.5||A||B" gives ParameterExpression
	''' "[Measures].[Sales]", ParameterValueNumeric 12.5 and ParameterMembersExpression "A|B". The
	''' same object that was passed in is changed and also returned.
	''' </summary>
	Private Function SetFunctionParamsFrom_External(ByRef myfunctionparameter As ParserFunctionParameter, ByVal Parameter As String) As ParserFunctionParameter

        Dim myparam As String = ""
        Dim myvalue As Double

        ' A limit of -1 means no limit, so every "||"-separated piece becomes its own token.
        Dim zzz() As String = Split(Parameter, "||", -1)

        ' A Parameter without "||" yields a single token, so nothing is parsed. The members
        ' expression is still reset to "" further down.
        If zzz.Length > 1 Then

            For Each vv As String In zzz

                If vv.StartsWith("€MEASURES€") Then
                    myfunctionparameter.ParameterExpression = vv.Replace("€MEASURES€", "")
                ElseIf vv.StartsWith("€VALUE€") Then
                    vv = vv.Replace("€VALUE€", "")
                    myvalue = Convert.ToDouble(vv, System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                    myfunctionparameter.ParameterValueNumeric = myvalue
                ElseIf vv.StartsWith("€OPERATOR€") Then
                    ' The operator token is dropped when the current function is Filter, so
                    ' ParameterValueExpression keeps whatever it held before.
                    If mvarParserFunction.FunctionName <> "Filter" Then
                        myfunctionparameter.ParameterValueExpression = vv.Replace("€OPERATOR€", "")
                    End If
                Else
                    ' Untagged tokens are joined with a single "|", and no separator is added
                    ' before the first one.
                    If myparam <> "" Then
                        myparam += "|"
                    End If
                    myparam += vv
                End If

            Next

        End If


        myfunctionparameter.ParameterMembersExpression = myparam

        Return myfunctionparameter

    End Function

    Private Sub OnComboBoxFunctionSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxFunction.SelectedIndexChanged
        ' While mvarFirstPass is set, selection changes come from initialisation and are ignored.
        ' After that, an index of -1 (no selection) is also ignored.
        If mvarFirstPass = True Then
            'Everything is done in initialise
        Else
            If ComboBoxFunction.SelectedIndex >= 0 Then
                SelectedFunction()
            End If
        End If
    End Sub

	''' <summary>
	''' The form is hidden rather than closed, so the caller can still read its state after Cancel.
	''' </summary>
	Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
		mvarDialogOk = False
		Me.Hide()
	End Sub

	Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
	End Sub

	''' <summary>
	''' Validates first, then writes the function back through the MDX-editor path or the normal
	''' path, depending on EtoMojSource.
	''' </summary>
	Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)

        Dim mymembercount As String = ""

        mymembercount = Me.ParameterMembersExpression

        ' VB's string "=" treats Nothing as equal to "", so an empty expression and a missing one
        ' both trip this check. The message is only shown while the condition combo is at index 6.
        If (mymembercount Is Nothing Or mymembercount = "") AndAlso cmbCondition.SelectedIndex = 6 Then

            Dim messageText As String = ""

            messageText = My.Resources.CubePlayerLocalization.Z0004_SELECT_ONE_MEMBER + vbCrLf
            messageText = messageText + My.Resources.CubePlayerLocalization.Z0004_SELECT_ONE_MEMBER1 + vbCrLf
            messageText &= vbCrLf
            messageText = messageText + My.Resources.CubePlayerLocalization.Z0004_SELECT_ONE_MEMBER2 + vbCrLf
            messageText &= vbCrLf
            MessageBox.Show(messageText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' The form stays visible, so the user can add a member and press OK again.
            mvarDialogOk = False

            Exit Sub
        End If

        If EtoMojSource = "MDXEditor" Then

            UpdateSetFunctionInMDXeditor()

        Else
            UpdateSetFunction()
        End If

        mvarDialogOk = True
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Runs the same member check as OnButtonOkClick, but always applies Fname and parameter
    ''' through UpdateSetFunction_External, whatever EtoMojSource holds.
    ''' </summary>
    Public Sub OnButtonOkClick_External(ByVal MySender As Object, ByVal e As System.EventArgs, ByVal Fname As String, ByVal parameter As String)

        Dim mymembercount As String = ""

        mymembercount = Me.ParameterMembersExpression

        If (mymembercount Is Nothing Or mymembercount = "") AndAlso cmbCondition.SelectedIndex = 6 Then

            Dim messageText As String = ""

            messageText = My.Resources.CubePlayerLocalization.Z0004_SELECT_ONE_MEMBER + vbCrLf
            messageText = messageText + My.Resources.CubePlayerLocalization.Z0004_SELECT_ONE_MEMBER1 + vbCrLf
            messageText &= vbCrLf
            messageText = messageText + My.Resources.CubePlayerLocalization.Z0004_SELECT_ONE_MEMBER2 + vbCrLf
            messageText &= vbCrLf
            MessageBox.Show(messageText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            mvarDialogOk = False

            Exit Sub
        End If

        UpdateSetFunction_External(Fname, parameter)

        mvarDialogOk = True
        Me.Hide()
    End Sub

    Private Sub OnButtonSelectMeasure(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectMeasure.Click

        ' Without a cube the button does nothing, and no dialog is opened.
        If mvarCube Is Nothing Then
            Exit Sub
        End If

		Dim DialogPopupSelectMeasure As DialogPopupSelectMeasure

		Dim selectedMeasure As Measure
		Dim measure1 As Measure
		Dim measure2 As Measure


        DialogPopupSelectMeasure = New DialogPopupSelectMeasure(Me.QTR)
        DialogPopupSelectMeasure.ImageList16 = Me.ImageList16
        DialogPopupSelectMeasure.ImageList16Olap = Me.ImageList16Olap

        DialogPopupSelectMeasure.InitialiseControlState(False)

		DialogPopupSelectMeasure.SetButtonIcons()

		DialogPopupSelectMeasure.ShowDialog(Me)

        ' "GetType Is" demands the exact type, so an object of a class derived from Measure or
        ' QueryMeasure matches neither branch and leaves TextBoxMeasure unchanged.
        If DialogPopupSelectMeasure.DialogOk = True AndAlso DialogPopupSelectMeasure.Measure IsNot Nothing AndAlso DialogPopupSelectMeasure.Measure.GetType Is GetType(Measure) Then

            TextBoxMeasure.Text = DirectCast(DialogPopupSelectMeasure.Measure, Measure).MemberCaption
            TextBoxMeasure.Tag = DirectCast(DialogPopupSelectMeasure.Measure, Measure)

            If TextBoxMeasure.Tag IsNot Nothing Then

                selectedMeasure = CType(DialogPopupSelectMeasure.Measure, Measure)

                ' The display format starts as the measure's own format string and is replaced
                ' only for percentages.
                txtValue.DisplayFormat.CustomFormat = selectedMeasure.FormatString

                ' A format counts as a percentage if it contains "%" or, ignoring case, equals "p"
                ' or "percent". For example, "0.0%" switches both the edit and display formats to
                ' two-plus decimals with a % sign, and "#,##0" keeps "#,##0" for display.
                If selectedMeasure.FormatString.Contains("%") Or selectedMeasure.FormatString.ToLower = "p" Or selectedMeasure.FormatString.ToLower = "percent" Then
                    txtValue.EditFormat.CustomFormat() = "###,###,###,###,###,###,###,###,###,##0.00#########%"
                    txtValue.DisplayFormat.CustomFormat = "#,##0.00#########%"
                    txtValue.DisplayFormat.NullText = "0"
                Else
                    txtValue.EditFormat.CustomFormat() = "###,###,###,###,###,###,###,###,###,##0.00#########"
                    txtValue.DisplayFormat.NullText = "0"
                End If

            End If

        ElseIf DialogPopupSelectMeasure.DialogOk = True AndAlso DialogPopupSelectMeasure.Measure IsNot Nothing AndAlso DialogPopupSelectMeasure.Measure.GetType Is GetType(QueryMeasure) Then

            ' A QueryMeasure is resolved by name against QTR.SelectedCube. If no measure has that
            ' name, the caption is still shown, but Tag becomes Nothing and the value formats are
            ' left as they were.
            TextBoxMeasure.Text = DirectCast(DialogPopupSelectMeasure.Measure, QueryMeasure).MeasureCaption

            measure1 = QTR.SelectedCube.Measures(DirectCast(DialogPopupSelectMeasure.Measure, QueryMeasure).MeasureName)

            If measure1 IsNot Nothing Then
                TextBoxMeasure.Tag = measure1
            Else
                TextBoxMeasure.Tag = Nothing
            End If

            If TextBoxMeasure.Tag IsNot Nothing Then

                measure2 = measure1

                txtValue.DisplayFormat.CustomFormat = measure2.FormatString

                If measure2.FormatString.Contains("%") Or measure2.FormatString.ToLower = "p" Or measure2.FormatString.ToLower = "percent" Then
                    txtValue.EditFormat.CustomFormat() = "###,###,###,###,###,###,###,###,###,##0.00#########%"
                    txtValue.DisplayFormat.CustomFormat = "#,##0.00#########%"
                    txtValue.DisplayFormat.NullText = "0"
                Else
                    txtValue.EditFormat.CustomFormat() = "###,###,###,###,###,###,###,###,###,##0.00#########"
                    txtValue.DisplayFormat.NullText = "0"
                End If

            End If

        End If

        ' Cleanup runs whether the user confirmed or cancelled the child dialog.
        Me.RemoveOwnedForm(DialogPopupSelectMeasure)
        DialogPopupSelectMeasure.Close()
        DialogPopupSelectMeasure.Dispose()
        DialogPopupSelectMeasure = Nothing

    End Sub

    Private Sub ButtonAddMembers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAddMembers.Click

        ' Adding is only possible once a cube is loaded. The current function's name (avj) decides
        ' which dialog opens.
        If Me.Cube Is Nothing Then
            Exit Sub
        End If


        Dim DDLMember As Member
        Dim LocalCalculated_Member As LocalCalculatedMember
        Dim LocalCalculated_Set As LocalCalculatedSet
        Dim LocalCalculated_Level As Level

        Dim fname As String
        Dim avj As String = Me.ParserFunction.FunctionName

        Dim neg_m As String = ""

        DDLMember = Nothing
        LocalCalculated_Member = Nothing
        LocalCalculated_Level = Nothing
        LocalCalculated_Set = Nothing

        ' Row 0 of GridMembers is the header, so a row count above 1 means one entry already
        ' exists. DDLevel and NonEmpty accept only that one entry, and each shows its own
        ' localized warning naming the function.
        If avj = "DDLevel" Then

            If GridMembers.Rows.Count > 1 Then

                neg_m += My.Resources.CubePlayerLocalization.Z0027_CURRENT_FUNCTION_1
                neg_m += vbCrLf
                neg_m += "                     " & avj & "                    "
                neg_m += vbCrLf
                neg_m += My.Resources.CubePlayerLocalization.Z0027_CURRENT_FUNCTION_4
                neg_m += vbCrLf
                MessageBox.Show(neg_m, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Exit Sub

            End If
        ElseIf avj = "NonEmpty" Then
            If GridMembers.Rows.Count > 1 Then

                neg_m += My.Resources.CubePlayerLocalization.Z0027_CURRENT_FUNCTION_1
                neg_m += vbCrLf
                neg_m += "                     " & avj & "                    "
                neg_m += vbCrLf
                neg_m += My.Resources.CubePlayerLocalization.Z0027_CURRENT_FUNCTION_3
                neg_m += vbCrLf
                MessageBox.Show(neg_m, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Exit Sub

            End If
        End If

        LocalCalculated_Level = Nothing

        If avj = "DDLevel" Then

            fname = ""

            Dim h_d As Dimension = Nothing

            ' The hierarchy text in mvarHierarchy narrows the level dialog to that hierarchy and
            ' its dimension. If either cannot be resolved, the dialog opens unscoped, and any
            ' exception from that initialisation is swallowed.
            Dim my_h As Heirarchy = Me.Cube.GetHeirarchyFromString(mvarHierarchy)

            If my_h IsNot Nothing Then
                h_d = my_h.Dimension
            End If


            Dim dialognewlevel As DialogSelectDimensionLevel
            Dim selectedLevel As Level
            dialognewlevel = New DialogSelectDimensionLevel(mvarCube)
            dialognewlevel.ImageList16 = Me.ImageList16
            dialognewlevel.ImageList16Olap = Me.ImageList16Olap

            If my_h IsNot Nothing AndAlso h_d IsNot Nothing Then
                dialognewlevel.InitialiseControlState1(h_d.UniqueName, my_h.UniqueName)
            Else
                Try
                    dialognewlevel.InitialiseControlState(Nothing, Nothing)
                Catch ex As Exception

                End Try

            End If

            dialognewlevel.ShowDialog(Me)

            ' Only a confirmed level dialog fills LocalCalculated_Level. On cancel it stays
            ' Nothing and no row is added.
            If dialognewlevel.DialogOk = True Then
                selectedLevel = dialognewlevel.Level
                LocalCalculated_Level = dialognewlevel.Level
            End If

            dialognewlevel.Close()
            dialognewlevel.Dispose()
            dialognewlevel = Nothing

        Else

            ' The member dialog receives the function name, so it can tailor its choices to the
            ' current function.
            Dim dialogSelectMember As DialogSelectCubeMember = New DialogSelectCubeMember(Me.Cube, avj)

            dialogSelectMember.ImageList16 = Me.ImageList16
            dialogSelectMember.ImageList16Olap = Me.ImageList16Olap

            dialogSelectMember.InitialiseControls()

            dialogSelectMember.SetButtonIcons()

            dialogSelectMember.ShowDialog(Me)

            If dialogSelectMember.DialogOk = True Then

                ' Results are taken in a fixed order: a cube member first, then a local calculated
                ' member, then a local calculated set, then a level. Only the first non-null one
                ' is kept, so at most one row is added per click.
                DDLMember = dialogSelectMember.Member

                If DDLMember Is Nothing Then
                    LocalCalculated_Member = dialogSelectMember.LocalCalculated_Member

                    If LocalCalculated_Member Is Nothing Then
                        LocalCalculated_Set = dialogSelectMember.LocalCalculated_Set

                        If LocalCalculated_Set Is Nothing Then
                            LocalCalculated_Level = dialogSelectMember.Level_Level
                        End If
                    End If
                End If

            End If

            Me.RemoveOwnedForm(dialogSelectMember)
            dialogSelectMember.Close()
            dialogSelectMember.Dispose()
            dialogSelectMember = Nothing
        End If

        If DDLMember IsNot Nothing Then

            ' Appends a row: column 0 gets its row index and column 1 the caption, UserData holds
            ' the object itself, and the new row becomes current. With a header and two entries
            ' (count 3), the new row is index 3, numbered 3.
            With GridMembers
                .BeginUpdate()
                .Rows.Count += 1
                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                .Item(.Rows.Count - 1, 1) = DDLMember.MemberCaption
                .Rows(.Rows.Count - 1).UserData = DDLMember
                .Row = .Rows.Count - 1
                .EndUpdate()
            End With

            ' CheckValues is called after every change to the grid, here and in
            ' ButtonRemoveMembers_Click.
            CheckValues()

        Else
            If LocalCalculated_Member IsNot Nothing Then

                With GridMembers
                    .BeginUpdate()
                    .Rows.Count += 1
                    .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                    .Item(.Rows.Count - 1, 1) = LocalCalculated_Member.Name
                    .Rows(.Rows.Count - 1).UserData = LocalCalculated_Member
                    .Row = .Rows.Count - 1
                    .EndUpdate()
                End With

                CheckValues()
            End If

            ' Reached both from the DDLevel dialog and from the member dialog's last fallback. The
            ' level's Name is shown as the caption.
            If LocalCalculated_Level IsNot Nothing Then

                With GridMembers
                    .BeginUpdate()
                    .Rows.Count += 1
                    .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                    .Item(.Rows.Count - 1, 1) = LocalCalculated_Level.Name
                    .Rows(.Rows.Count - 1).UserData = LocalCalculated_Level
                    .Row = .Rows.Count - 1
                    .EndUpdate()
                End With

                CheckValues()
            End If

            If LocalCalculated_Set IsNot Nothing Then

                With GridMembers
                    .BeginUpdate()
                    .Rows.Count += 1
                    .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                    .Item(.Rows.Count - 1, 1) = LocalCalculated_Set.Name
                    .Rows(.Rows.Count - 1).UserData = LocalCalculated_Set
                    .Row = .Rows.Count - 1
                    .EndUpdate()

                End With

                CheckValues()

            End If


        End If


    End Sub

    Private Sub ButtonRemoveMembers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRemoveMembers.Click


        ' Any exception while editing the grid is swallowed, so CheckValues below still runs.
        Try

            With GridMembers
                .BeginUpdate()
                ' Only rows holding exactly a Member, Level, LocalCalculatedMember or LocalCalculatedSet are removed
                ' here; the header row 0 is never removed. If any rows remain, selection returns
                ' to row 1.
                If .Row > 0 AndAlso .Rows(.Row).UserData IsNot Nothing Then
                    Select Case True

                        Case .Rows(.Row).UserData.GetType Is GetType(Member)
                            .RemoveItem(.Row)
                            If .Row > 0 Then
                                .Row = 1
                            End If
                        Case .Rows(.Row).UserData.GetType Is GetType(Level)
                            .RemoveItem(.Row)
                            If .Row > 0 Then
                                .Row = 1
                            End If
                        Case .Rows(.Row).UserData.GetType Is GetType(LocalCalculatedMember)

                            .RemoveItem(.Row)
                            If .Row > 0 Then
                                .Row = 1
                            End If
                        Case .Rows(.Row).UserData.GetType Is GetType(LocalCalculatedSet)
                            .RemoveItem(.Row)
                            If .Row > 0 Then
                                .Row = 1
                            End If

                    End Select

                End If

                ' Renumbers column 0 from 1 after a removal so the numbers stay contiguous. For
                ' example, rows numbered 1, 2, 3 lose row 2 and become 1, 2.
                If .Rows.Count > 0 Then
                    For p As Integer = 1 To .Rows.Count - 1
                        .Item(p, 0) = CType(p, String)
                    Next

                End If

                .EndUpdate()

            End With

        Catch ex As Exception

        End Try

        CheckValues()

    End Sub

    ''' <summary>
    ''' Read-only view of mvarCube. Both the add-member and measure handlers exit early while it is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarCube
        End Get
    End Property

    ''' <summary>
    ''' Supplies the query result used to build the measure dialog and to look up a QueryMeasure's
    ''' cube measure by name.
    ''' </summary>
    Public Property QTR() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        Get
            Return mvarQueryTableResult
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult)
            mvarQueryTableResult = value
        End Set
    End Property

    Public ReadOnly Property ParserFunction() As ParserFunction
        Get
            ' Returns mvarParserFunction unchanged, so the result is Nothing while no function is
            ' set.
            If mvarParserFunction IsNot Nothing Then
                Return mvarParserFunction
            Else
                Return Nothing
            End If
        End Get
	End Property

End Class
End Namespace
