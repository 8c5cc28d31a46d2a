' Builds the text that the inner-function selector hands back to its caller, and handles the small
' interactions on its controls. ParameterMembersCaptionExpression and ParameterExpression read the
' member grid and the measure box and return MDX-style names. Both of them also write the shared
' mvarWithExpression field, which WithMemberExpression exposes. Reading the members property
' clears that field before it rebuilds it, so the members must be read before the measure, or the
' measure's WITH text is lost. MeasuresByCaption fills a cached measure list from the cube once,
' and it can preset the measure box while it does so. The remaining handlers keep the sort
' checkboxes, the OK button and the Remove button consistent.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapInnerFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' Reading this property has side effects: it resets FunctionHelperString and
    ''' mvarWithExpression and then rebuilds both from the grid. The result is the selected names
    ''' joined by "|", then a run of fifteen "€", then one descriptor record per row. For example, a
    ''' single Member row "[D].[H].[X]" gives "[D].[H].[X]" + 15 "€" +
    ''' "UNIQUENAME|=|;[D].[H].[X]€€||€€||€€ISSERVERDEFINED|=|;YES…". If no row carries recognised
    ''' data, the result is an empty string.
    ''' </summary>
    Public ReadOnly Property ParameterMembersCaptionExpression As String
        Get

            Dim parameters As String = ""
            Dim strCaption As String = ""
            ' These two fields are cleared here, so repeated reads do not pile up records or WITH
            ' clauses from earlier calls.
            FunctionHelperString = ""
            mvarWithExpression = ""

            If GridMembers.Visible Then
                Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = GridMembers
                Try
                    If grid.Rows.Count > 0 Then
                        Dim foundMember As Boolean = False
                        ' The loop starts at row 1, so row 0 is never read as data. Rows whose
                        ' UserData is Nothing, or is of an unlisted type, add nothing.
                        For t As Integer = 1 To grid.Rows.Count - 1
                            If Not grid.Rows(t).UserData Is Nothing Then
                                ' The type test is an exact match on the runtime type, so a
                                ' subclass of one of these types matches no case and is skipped.
                                Select Case True
                                    Case grid.Rows(t).UserData.GetType() Is GetType(Member)
                                        Dim sMember As Member = CType(grid.Rows(t).UserData, Member)
                                        If parameters <> "" Then parameters += "|"
                                        parameters += sMember.UniqueName
                                        foundMember = True
                                        ' Records are separated by "€$€$€$€$€". Inside a record,
                                        ' fields are separated by "€€||€€||€€", and each key is
                                        ' joined to its value by "|=|;".
                                        If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString + "€$€$€$€$€"
                                        FunctionHelperString = FunctionHelperString +
                                            "UNIQUENAME|=|;" + sMember.UniqueName +
                                            "€€||€€||€€ISSERVERDEFINED|=|;YES€€||€€||€€DIMENSION|=|;" + sMember.Heirarchy.Dimension.UniqueName +
                                            "€€||€€||€€HIERARCHY|=|;" + sMember.Heirarchy.UniqueName +
                                            "€€||€€||€€NAME|=|;" + sMember.Name +
                                            "€€||€€||€€CAPTION|=|;" + sMember.Caption +
                                            "TYPE|=|;MEMBER"
                                    Case grid.Rows(t).UserData.GetType() Is GetType(RangeMember)
                                        Dim sMember As RangeMember = CType(grid.Rows(t).UserData, RangeMember)
                                        If parameters <> "" Then parameters += "|"
                                        parameters += sMember.AggregateUniqueName
                                        foundMember = True
                                        ' This drops a trailing separator, which happens when
                                        ' AggregateUniqueName is empty; in that case the row adds
                                        ' nothing to the joined names.
                                        If parameters.EndsWith("|") Then parameters = parameters.Substring(0, parameters.Length - 1)

                                        If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString + "€$€$€$€$€"
                                        FunctionHelperString = FunctionHelperString +
                                            "UNIQUENAME|=|;" + sMember.AggregateUniqueName +
                                            "€€||€€||€€ISSERVERDEFINED|=|;NO€€||€€||€€EXPRESSION|=|;" + sMember.WithMemberExpressionOnly +
                                            "€€||€€||€€WITH|=|;" + sMember.WithMemberExpression +
                                            "€€||€€||€€DIMENSION|=|;" + sMember.Heirarchy.Dimension.UniqueName +
                                            "€€||€€||€€HIERARCHY|=|;" + sMember.Heirarchy.UniqueName +
                                            "€€||€€||€€NAME|=|;" + sMember.Name +
                                            "€€||€€||€€CAPTION|=|;" + sMember.Caption +
                                            "TYPE|=|;RANGEMEBER"
                                    Case grid.Rows(t).UserData.GetType() Is GetType(Level)
                                        Dim sMember As Level = CType(grid.Rows(t).UserData, Level)
                                        If parameters <> "" Then parameters += "|"
                                        ' A Level is passed as the set of all its members rather
                                        ' than as a single member. For example, "[D].[H].[L]"
                                        ' becomes "[D].[H].[L].AllMembers".
                                        parameters += sMember.UniqueName + ".AllMembers"
                                        foundMember = True
                                        If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString + "€$€$€$€$€"
                                        FunctionHelperString = FunctionHelperString +
                                            "UNIQUENAME|=|;" + sMember.UniqueName +
                                            "€€||€€||€€ISSERVERDEFINED|=|;YES€€||€€||€€DIMENSION|=|;" + sMember.Heirarchy.Dimension.UniqueName +
                                            "€€||€€||€€HIERARCHY|=|;" + sMember.Heirarchy.UniqueName +
                                            "€€||€€||€€NAME|=|;" + sMember.Name +
                                            "€€||€€||€€CAPTION|=|;" + sMember.Caption +
                                            "TYPE|=|;LEVEL"
                                    Case grid.Rows(t).UserData.GetType() Is GetType(CPMember)
                                        Dim sMember As CPMember = CType(grid.Rows(t).UserData, CPMember)
                                        If parameters <> "" Then parameters += "|"
                                        parameters += sMember.UniqueName
                                        foundMember = True
                                        If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString + "€$€$€$€$€"
                                        FunctionHelperString = FunctionHelperString +
                                            "UNIQUENAME|=|;" + sMember.UniqueName +
                                            "€€||€€||€€ISSERVERDEFINED|=|;NO€€||€€||€€EXPRESSION|=|;€€||€€||€€WITH|=|;" + sMember.WithMemberExpression +
                                            "€€||€€||€€DIMENSION|=|;" + sMember.Heirarchy.Dimension.UniqueName +
                                            "€€||€€||€€HIERARCHY|=|;" + sMember.Heirarchy.UniqueName +
                                            "€€||€€||€€HMU|=|;" + sMember.Heirarchy.Member.UniqueName +
                                            "€€||€€||€€NAME|=|;" + sMember.Name +
                                            "€€||€€||€€CAPTION|=|;" + sMember.Caption +
                                            "TYPE|=|;CPMEMBER"
                                    Case grid.Rows(t).UserData.GetType() Is GetType(LocalCalculatedMember)
                                        Dim sMember As LocalCalculatedMember = CType(grid.Rows(t).UserData, LocalCalculatedMember)
                                        ' The value read here is mvarWithExpression as rebuilt so
                                        ' far in this read, since the field was cleared at the
                                        ' start. WITH clauses from several calculated rows
                                        ' therefore chain: rows with clauses A and B leave "A|B".
                                        Dim withExpression As String = Me.WithMemberExpression
                                        If withExpression <> "" Then withExpression += "|"
                                        withExpression += sMember.WithMemberExpression
                                        mvarWithExpression = withExpression
                                        If parameters <> "" Then parameters += "|"
                                        parameters += sMember.UniqueName
                                        foundMember = True
                                        If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString + "€$€$€$€$€"
                                        FunctionHelperString = FunctionHelperString +
                                            "UNIQUENAME|=|;" + sMember.UniqueName +
                                            "€€||€€||€€ISSERVERDEFINED|=|;NO€€||€€||€€EXPRESSION|=|;" + sMember.Expression +
                                            "€€||€€||€€WITH|=|;" + sMember.WithMemberExpression +
                                            "€€||€€||€€DIMENSION|=|;" + sMember.Dimension.UniqueName +
                                            "€€||€€||€€HIERARCHY|=|;" + sMember.Heirarchy.UniqueName +
                                            "€€||€€||€€HMU|=|;" + sMember.ParentMember.UniqueName +
                                            "€€||€€||€€NAME|=|;" + sMember.Name +
                                            "€€||€€||€€CAPTION|=|;" + sMember.Caption +
                                            "TYPE|=|;LCM"
                                    Case grid.Rows(t).UserData.GetType() Is GetType(LocalCalculatedSet)
                                        Dim sMember As LocalCalculatedSet = CType(grid.Rows(t).UserData, LocalCalculatedSet)
                                        Dim withExpression As String = Me.WithMemberExpression
                                        If withExpression <> "" Then withExpression += "|"
                                        withExpression += sMember.WithMemberExpression
                                        mvarWithExpression = withExpression
                                        If parameters <> "" Then parameters += "|"
                                        ' A calculated set is passed as its first item. The same
                                        ' ".Item(0)" suffix is also written into the record's
                                        ' UNIQUENAME.
                                        parameters += sMember.UniqueName + ".Item(0)"
                                        foundMember = True
                                        If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString + "€$€$€$€$€"
                                        FunctionHelperString = FunctionHelperString +
                                            "UNIQUENAME|=|;" + sMember.UniqueName +
                                            ".Item(0)€€||€€||€€ISSERVERDEFINED|=|;NO€€||€€||€€EXPRESSION|=|;" + sMember.Expression +
                                            "€€||€€||€€WITH|=|;" + sMember.WithMemberExpression +
                                            "€€||€€||€€DIMENSION|=|;" + sMember.Heirarchy.Dimension.UniqueName +
                                            "€€||€€||€€HIERARCHY|=|;" + sMember.Heirarchy.UniqueName +
                                            "€€||€€||€€HMU|=|;" + sMember.Heirarchy.Member.UniqueName +
                                            "€€||€€||€€NAME|=|;" + sMember.Name +
                                            "€€||€€||€€CAPTION|=|;" + sMember.Caption +
                                            "TYPE|=|;LCS"
                                End Select
                            End If

                        Next t
                    End If
                Catch ex As Exception

                End Try
                grid = Nothing
            End If

            ' The fifteen-"€" run is added only when at least one record exists, so a caller can
            ' split the plain names from the descriptors on it.
            If FunctionHelperString <> "" Then parameters += "€€€€€€€€€€€€€€€" + FunctionHelperString

            Return parameters

        End Get

    End Property

    ''' <summary>
    ''' Returns the selected measure's unique name when the box's Tag holds a Measure. Otherwise it
    ''' wraps the typed text, so "Sales" gives "[Measures].[Sales]".
    ''' </summary>
    Public ReadOnly Property ParameterExpression As String
        Get
            Dim parameters As String = ""
            ' The Tag must be exactly of type Measure; any other object in it falls through to the
            ' typed text.
            If TextBoxMeasure.Tag IsNot Nothing AndAlso TextBoxMeasure.Tag.GetType() Is GetType(Measure) Then
                ' Only a CPMeasure adds WITH text. Its clauses are appended to the current
                ' mvarWithExpression, so each further read appends them again. Reading
                ' ParameterMembersCaptionExpression afterwards clears them.
                If CType(TextBoxMeasure.Tag, Measure).MeasureScope = MeasureScopeEnum.CPMeasure Then

                    parameters = WithMemberExpression
                    If parameters <> "" Then parameters += "|"
                    parameters += CType(TextBoxMeasure.Tag, Measure).WithMemberExpression
                    parameters += CType(TextBoxMeasure.Tag, Measure).ExtractRelatedWithExpression()
                    mvarWithExpression = parameters
                End If
                Return CType(TextBoxMeasure.Tag, Measure).UniqueName
            Else
                Return "[Measures].[" + TextBoxMeasure.Text + "]"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the WITH text gathered by the two parameter properties, and returns an empty string
    ''' instead of Nothing before either has run.
    ''' </summary>
    Public ReadOnly Property WithMemberExpression As String
        Get
            If String.IsNullOrEmpty(mvarWithExpression) Then mvarWithExpression = String.Empty
            Return mvarWithExpression
        End Get
    End Property

    ''' <summary>
    ''' Keeps exactly one sort direction checked. Setting the other box here fires that box's
    ''' handler, which then finds a consistent state and stops. For example, checking Ascending
    ''' unchecks Descending, and Descending's handler sees Ascending checked and changes nothing.
    ''' </summary>
    Private Sub OncheckAscendingCheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles checkAscending.CheckStateChanged
        If checkAscending.CheckState = CheckState.Checked Then
            If checkDescending.CheckState = CheckState.Checked Then checkDescending.CheckState = CheckState.Unchecked
        Else
            If checkDescending.CheckState = CheckState.Unchecked Then checkDescending.CheckState = CheckState.Checked
        End If
    End Sub
    ''' <summary>
    ''' This mirrors the Ascending handler, so unchecking either box checks the other and both boxes
    ''' can never be off at once.
    ''' </summary>
    Private Sub OncheckDescendingCheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles checkDescending.CheckStateChanged
        If checkDescending.CheckState = CheckState.Checked Then
            If checkAscending.CheckState = CheckState.Checked Then checkAscending.CheckState = CheckState.Unchecked
        Else
            If checkAscending.CheckState = CheckState.Unchecked Then checkAscending.CheckState = CheckState.Checked
        End If
    End Sub
    ''' <summary>
    ''' The function object is created on first use, and its name is always reset first. An
    ''' all-blank name leaves the name empty and OK disabled, so the dialog cannot be confirmed
    ''' without a name.
    ''' </summary>
    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        If mvarParserFunction Is Nothing Then mvarParserFunction = New CPInnerFunction
        mvarParserFunction.FunctionItemName = ""
        ButtonOk.Enabled = False
        If Len(Trim(txtName.Text)) > 0 Then
            mvarParserFunction.FunctionItemName = Trim(txtName.Text)
            ButtonOk.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' While mvarFirstPass is set, visibility changes are ignored; after that, the members label
    ''' follows the measure box's visibility.
    ''' </summary>
    Private Sub TextBoxMeasure_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMeasure.VisibleChanged
        If mvarFirstPass Then

        Else
            LabelMembers.Visible = TextBoxMeasure.Visible
        End If
    End Sub

    ''' <summary>
    ''' The keys are handled at form level. In WinForms, a form only sees these keys while a child
    ''' control has focus if KeyPreview is set. Enter honours the OK button's enabled state, so a
    ''' blank name cannot be confirmed from the keyboard.
    ''' </summary>
    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If ButtonOk.Enabled Then OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

#Region "Set Icons"
    ''' <summary>
    ''' The icons are picked by fixed positions in ImageList16. If one lookup fails, the exception
    ''' is ignored and the later assignments are skipped, so some buttons may keep no image.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)
            Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The measure list is built once and then cached, and every call returns the same collection.
    ''' While it is still empty, each call tries again, so a cube loaded later is picked up. Only
    ''' the first hierarchy of the first measure dimension is read.
    ''' </summary>
    Public ReadOnly Property MeasuresByCaption As CPMeasures
        Get
            If mvarQueryMeasures Is Nothing Then mvarQueryMeasures = New CPMeasures

            ' A non-empty cache is returned at once, so the measure box is preset only on the
            ' build pass.
            If mvarQueryMeasures.Count > 0 Then Return mvarQueryMeasures
            If mvarCube Is Nothing Then Return mvarQueryMeasures
            If mvarCube.MeasureDimensions Is Nothing Then Return mvarQueryMeasures
            If mvarCube.MeasureDimensions.Count <= 0 Then Return mvarQueryMeasures
            Dim cubeLevels As Levels = mvarCube.MeasureDimensions(0).Heirarchies(0).Levels

            If cubeLevels IsNot Nothing AndAlso cubeLevels.Count > 0 Then


                For Each currentLevel As Level In cubeLevels
                    Dim groups As CPMeasureGroups = currentLevel.DefaultMeasureGroups

                    If groups IsNot Nothing AndAlso groups.Count > 0 Then
                        For Each measureGroup As CPMeasureGroup In groups
                            If measureGroup.Measures IsNot Nothing AndAlso measureGroup.Measures.Count > 0 Then
                                ' Default groups are read before user groups within each level,
                                ' and the list keeps that order. Every measure marked
                                ' MemberDefault overwrites the measure box, so the last such
                                ' measure found wins.
                                For Each currentMeasure As Measure In measureGroup.Measures
                                    If currentMeasure.MemberDefault Then
                                        TextBoxMeasure.Text = currentMeasure.MemberCaption
                                        TextBoxMeasure.Tag = currentMeasure
                                    End If
                                    mvarQueryMeasures.Add(currentMeasure)
                                Next
                            End If
                        Next
                    End If
                    groups = currentLevel.UserMeasureGroups

                    If groups IsNot Nothing AndAlso groups.Count > 0 Then
                        For Each measureGroup As CPMeasureGroup In groups
                            If measureGroup.Measures IsNot Nothing AndAlso measureGroup.Measures.Count > 0 Then
                                For Each currentMeasure As Measure In measureGroup.Measures
                                    mvarQueryMeasures.Add(currentMeasure)
                                Next
                            End If
                        Next
                    End If

                Next
            End If
            Return mvarQueryMeasures
        End Get
    End Property

    Private Sub GridMembers_MouseUp(sender As Object, e As MouseEventArgs) Handles GridMembers.MouseUp
        CheckValues()
    End Sub
    ''' <summary>
    ''' Remove is enabled only when there is a data row below row 0 and the current row is past row
    ''' 0. So a grid holding only row 0, or the cursor on row 0, or no row selected, leaves it
    ''' disabled.
    ''' </summary>
    Private Sub CheckValues()
        Try

            ' Errors while reading the grid are ignored, and the button then keeps its previous
            ' state.
            ButtonRemoveMembers.Enabled = GridMembers.Rows.Count > 1 AndAlso GridMembers.Row > 0


        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
