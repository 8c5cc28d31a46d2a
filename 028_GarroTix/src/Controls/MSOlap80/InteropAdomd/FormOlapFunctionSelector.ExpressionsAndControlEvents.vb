' Rebuilds saved local calculated sets and members for the function selector dialog from the
' parser function's helper string, exposes the chosen measure and WITH expression, and keeps the
' dialog's controls consistent as the user edits. The helper string holds records split by
' "€$€$€$€$€" and fields split by "€€||€€||€€"; the set parser also splits each field into a key
' and a value on "|=|;". Both extractors resolve hierarchies and members against the supplied Cube
' and return the first record whose name matches. MeasuresByCaption fills a cached measure list
' and, as it runs, puts the cube's default measure into TextBoxMeasure, which ParameterExpression
' then reads.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Forms.FormBase

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapFunctionSelector
    Inherits DialogPopupBaseNoTab

#Region " Private Members "

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Finds the local calculated set whose UNIQUENAMETOCOMPARE value equals NameString, ignoring
    ''' case. Each record is read as KEY|=|;VALUE fields; records flagged ISSERVERDEFINED=YES,
    ''' records whose HIERARCHY is missing or does not resolve in MyCube, and records whose TYPE is
    ''' not LCS are skipped. Returns Nothing when nothing matches or parsing throws, and in the
    ''' second case a message box is shown first.
    ''' </summary>
    Private Function ExtractDefinitionFromHelperString_Newversion_LCS(ByVal NameString As String, _
                                                            ByVal MyCube As Cube) As LocalCalculatedSet
        Dim c_strDefinitionString As String = mvarParserFunction.FunctionHelperExpression
        Dim l_LocalCalculatedSet As LocalCalculatedSet = Nothing
        Dim l_strType As String = ""
        Dim l_strUniqueNameToCompare As String = ""
        Dim l_strSplitMembers() As String
        Dim l_strSplitItems() As String
        Dim l_strSplitMember As String
        Dim l_strSplitItem As String
        Dim l_bIsServerDefined As Boolean
        Dim l_strSplitHierarchy As String
        Dim l_Hierarchy As Heirarchy
        ' Both markers must appear somewhere in the whole string before any record is parsed, so a
        ' string with no LCS entry returns at once.
        If Not c_strDefinitionString.Contains("ISSERVERDEFINED") Then
            Return Nothing
        End If
        If Not c_strDefinitionString.Contains("TYPE|=|;LCS") Then
            Return Nothing
        End If

        l_strSplitMembers = Split(c_strDefinitionString, "€$€$€$€$€")
        If l_strSplitMembers.Length < 1 Then
            Return Nothing
        End If
        Try
            ' The loop keeps the array that l_strSplitMembers held when it started, so the
            ' key/value splits below reuse that variable without changing which records are
            ' visited.
            For Each l_strSplitMember In l_strSplitMembers
                l_strSplitItems = Split(l_strSplitMember, "€€||€€||€€")
                ' Per-record state is reset here so a value from an earlier record cannot leak
                ' into this one.
                l_strSplitHierarchy = ""
                l_bIsServerDefined = False
                l_Hierarchy = Nothing
                l_strType = ""
                l_strUniqueNameToCompare = ""
                ' First pass over the fields looks only for the ISSERVERDEFINED flag; an empty
                ' value leaves the record treated as not server defined.
                For Each l_strSplitItem In l_strSplitItems
                    l_strSplitMembers = Split(l_strSplitItem, "|=|;")
                    If l_strSplitMembers.Length = 2 Then
                        If Not String.IsNullOrEmpty(l_strSplitMembers(1)) Then
                            If l_strSplitMembers(0) = "ISSERVERDEFINED" Then
                                If l_strSplitMembers(1) = "YES" Then
                                    l_bIsServerDefined = True
                                End If
                                Exit For
                            End If
                        End If
                    End If
                Next l_strSplitItem
                If Not l_bIsServerDefined Then

                    ' Second pass takes the first non-empty HIERARCHY value; the set is built on
                    ' that hierarchy.
                    For Each l_strSplitItem In l_strSplitItems
                        l_strSplitMembers = Split(l_strSplitItem, "|=|;")
                        If l_strSplitMembers.Length = 2 Then
                            If Not String.IsNullOrEmpty(l_strSplitMembers(1)) Then
                                If l_strSplitMembers(0) = "HIERARCHY" Then
                                    l_strSplitHierarchy = l_strSplitMembers(1)
                                    Exit For
                                End If
                            End If
                        End If
                    Next l_strSplitItem
                    If l_strSplitHierarchy <> "" Then
                        l_Hierarchy = MyCube.HeirarchyFromUniqueName(l_strSplitHierarchy)
                    End If
                    If l_Hierarchy Is Nothing Then GoTo ContinueHere
                    ' The hierarchy's first level must name a default member that resolves in the
                    ' cube, otherwise the record is skipped; the member itself is not used
                    ' afterwards.
                    Dim l_Member As Member = MyCube.MemberFromUniqueName(l_Hierarchy.Levels(0).HierarchyDefaultMember)
                    If l_Member Is Nothing Then GoTo ContinueHere
                    l_LocalCalculatedSet = New LocalCalculatedSet(l_Hierarchy)
                    ' Third pass fills the set from the known keys. Unknown keys and empty values
                    ' are ignored, and a repeated key keeps its last value, for example two
                    ' CAPTION fields leave the second caption.
                    For Each l_strSplitItem In l_strSplitItems
                        l_strSplitMembers = Split(l_strSplitItem, "|=|;")
                        If l_strSplitMembers.Length = 2 Then
                            If Not String.IsNullOrEmpty(l_strSplitMembers(1)) Then
                                If l_strSplitMembers(0) = "UNIQUENAME" Then
                                    l_LocalCalculatedSet.UniqueName = l_strSplitMembers(1)
                                ElseIf l_strSplitMembers(0) = "CAPTION" Then
                                    l_LocalCalculatedSet.Caption = l_strSplitMembers(1)
                                ElseIf l_strSplitMembers(0) = "NAME" Then
                                    l_LocalCalculatedSet.Name = l_strSplitMembers(1)
                                ElseIf l_strSplitMembers(0) = "EXPRESSION" Then
                                    l_LocalCalculatedSet.Expression = l_strSplitMembers(1)
                                ElseIf l_strSplitMembers(0) = "UNIQUENAMETOCOMPARE" Then
                                    l_strUniqueNameToCompare = l_strSplitMembers(1)
                                ElseIf l_strSplitMembers(0) = "TYPE" Then
                                    l_strType = l_strSplitMembers(1)
                                End If
                            End If
                        End If
                    Next l_strSplitItem
                    If Not l_strType = "LCS" Then
                        GoTo ContinueHere
                    End If
                    ' Example: NameString "[Top Sales]" matches a stored UNIQUENAMETOCOMPARE of
                    ' "[TOP SALES]" because both sides are upper-cased.
                    If l_strUniqueNameToCompare.ToUpper = NameString.ToUpper Then
                        Return l_LocalCalculatedSet
                    End If
                End If
ContinueHere:
            Next l_strSplitMember
        Catch ex As Exception
            MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Finds the local calculated member whose stored unique name equals NameString, ignoring case,
    ''' and rebuilds it on its parent member from MyCube. Unlike the set parser, fields are
    ''' positional: 0 unique name, 1 expression, 4 hierarchy unique name, 5 member unique name, 6
    ''' name, 7 caption; fields 2 and 3 are not read.
    ''' </summary>
    Private Function ExtractDefinitionFromHelperString(ByVal NameString As String, _
                                                                ByVal MyCube As Cube) As LocalCalculatedMember
        Dim c_strDefinitionString As String = mvarParserFunction.FunctionHelperExpression
        Dim l_LocalCalculatedMember As LocalCalculatedMember = Nothing
        Dim l_strSplitMembers() As String = Split(c_strDefinitionString, "€$€$€$€$€")
        If l_strSplitMembers.Length < 1 Then
            Return Nothing
        End If
        Try
            For Each l_strSplitMember As String In l_strSplitMembers
                Dim l_strSplitItems() As String = Split(l_strSplitMember, "€€||€€||€€")
                ' Records without exactly eight fields are skipped instead of being indexed, which
                ' avoids an out-of-range index.
                If l_strSplitItems.Length <> 8 Then
                    GoTo Continuehere
                End If
                If l_strSplitItems(0).ToUpper = NameString.ToUpper Then
                    Dim l_strSplitHierarchy As String = ""
                    ' The hierarchy is looked up only to check that it exists in the cube; the
                    ' member in field 5 is what the calculated member is built on.
                    Dim l_Hierarchy As Heirarchy = MyCube.HeirarchyFromUniqueName(l_strSplitItems(4))
                    If l_Hierarchy Is Nothing Then
                        GoTo Continuehere
                    End If
                    Dim l_Member As Member = MyCube.MemberFromUniqueName(l_strSplitItems(5))
                    If l_Member Is Nothing Then
                        GoTo Continuehere
                    End If
                    l_LocalCalculatedMember = New LocalCalculatedMember(l_Member)
                    l_LocalCalculatedMember.UniqueName = l_strSplitItems(0)
                    l_LocalCalculatedMember.Name = l_strSplitItems(6)
                    l_LocalCalculatedMember.Caption = l_strSplitItems(7)
                    l_LocalCalculatedMember.Expression = l_strSplitItems(1)
                    Return l_LocalCalculatedMember
                End If
Continuehere:
            Next l_strSplitMember
        Catch ex As Exception
            MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Reached when no record matches or an exception was caught; in both cases the value is
        ' Nothing.
        Return l_LocalCalculatedMember
    End Function

#End Region

#Region " Public Properties "
    ''' <summary>
    ''' Prefers the unique name of a Measure stored in the text box's Tag. Any other Tag falls back
    ''' to wrapping the typed text, for example "Sales" becomes "[Measures].[Sales]". The type test
    ''' uses Is, so it matches Measure itself and not a type derived from it.
    ''' </summary>
    Public ReadOnly Property ParameterExpression() As String
        Get
            Dim l_strReturn As String = ""
            If Not TextBoxMeasure.Tag Is Nothing Then
                If TextBoxMeasure.Tag.GetType Is GetType(Measure) Then
                    Return CType(TextBoxMeasure.Tag, Measure).UniqueName
                End If
            End If
            Return "[Measures].[" & TextBoxMeasure.Text & "]"
        End Get
    End Property
    Public ReadOnly Property WithMemberExpression() As String
        Get
            ' Turns Nothing into String.Empty and stores it in the field, so callers never receive
            ' Nothing.
            If String.IsNullOrEmpty(mvarWithExpression) Then
                mvarWithExpression = String.Empty
            End If
            Return mvarWithExpression
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Ascending and descending act as a pair in which exactly one stays checked. Checking
    ''' ascending unchecks descending. The change then fires the descending handler, which finds
    ''' ascending already checked and stops, so the two handlers do not recurse.
    ''' </summary>
    Private Sub OncheckAscendingCheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkAscending.CheckStateChanged
        If checkAscending.CheckState = CheckState.Checked Then
            If checkDescending.CheckState = CheckState.Checked Then
                checkDescending.CheckState = CheckState.Unchecked
            End If
        Else
            If checkDescending.CheckState = CheckState.Unchecked Then
                checkDescending.CheckState = CheckState.Checked
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the ascending handler. Unchecking descending checks ascending, so the user cannot
    ''' leave both boxes cleared.
    ''' </summary>
    Private Sub OncheckDescendingCheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkDescending.CheckStateChanged
        If checkDescending.CheckState = CheckState.Checked Then
            If checkAscending.CheckState = CheckState.Checked Then
                checkAscending.CheckState = CheckState.Unchecked
            End If
        Else
            If checkAscending.CheckState = CheckState.Unchecked Then
                checkAscending.CheckState = CheckState.Checked
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates the parser function on first use, then keeps its item name equal to the trimmed
    ''' text. OK is enabled only while that text is non-empty; for example "  Top5 " stores "Top5",
    ''' and "   " clears the name and disables OK.
    ''' </summary>
    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        If mvarParserFunction Is Nothing Then
            mvarParserFunction = New ParserFunction
        End If
        mvarParserFunction.FunctionItemName = ""
        ButtonOk.Enabled = False
        If Len(Trim$(txtName.Text)) > 0 Then
            mvarParserFunction.FunctionItemName = Trim$(txtName.Text)
            ButtonOk.Enabled = True
        End If
    End Sub

    Private Sub TextBoxMeasure_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxMeasure.VisibleChanged
        ' During the first pass the member controls keep their own visibility; after that they
        ' appear and hide together with the measure text box.
        If mvarFirstPass Then Exit Sub
        LabelMembers.Visible = TextBoxMeasure.Visible
        GridMembers.Visible = TextBoxMeasure.Visible
        ButtonAddMembers.Visible = TextBoxMeasure.Visible
        ButtonRemoveMembers.Visible = TextBoxMeasure.Visible
    End Sub

    ''' <summary>
    ''' Enter runs the OK handler only when OK is enabled, so the name rule above also applies to
    ''' the keyboard. Escape always runs the cancel handler. Both handlers are called with a Nothing
    ''' sender.
    ''' </summary>
    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If ButtonOk.Enabled Then
                    OnButtonOkClick(Nothing, System.EventArgs.Empty)
                End If
            Case Keys.Escape
                OnButtonCancelClick(Nothing, System.EventArgs.Empty)
        End Select
    End Sub

    ''' <summary>
    ''' Takes button images from fixed positions in ImageList16 and sets the form icon. Any
    ''' exception is swallowed, so a missing image leaves the buttons as they were.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds the measure list once and caches it. For each level of the first hierarchy of the
    ''' first measure dimension, measures from the default groups are added first, then those from
    ''' the user groups. An empty result is not treated as done, so each later read tries again.
    ''' </summary>
    Public ReadOnly Property MeasuresByCaption() As CPMeasures
        Get
            If mvarQueryMeasures Is Nothing Then
                mvarQueryMeasures = New CPMeasures
            End If
            If mvarQueryMeasures.Count > 0 Then
                Return mvarQueryMeasures
            End If
            ' With no cube or no measure dimension the empty list is returned without touching the
            ' text box.
            If mvarCube Is Nothing Then Return mvarQueryMeasures
            If mvarCube.MeasureDimensions Is Nothing Then Return mvarQueryMeasures
            If mvarCube.MeasureDimensions.Count <= 0 Then Return mvarQueryMeasures
            Dim l_MeasureLevels As Levels
            Dim l_LocalLevel As Level
            Dim l_LocalMeasure As Measure
            Dim l_CPMeasuresG As CPMeasureGroup
            Dim l_CPMeasureGroups As CPMeasureGroups


            l_MeasureLevels = mvarCube.MeasureDimensions(0).Heirarchies(0).Levels
            If Not l_MeasureLevels Is Nothing AndAlso l_MeasureLevels.Count > 0 Then
                For Each l_LocalLevel In l_MeasureLevels
                    l_CPMeasureGroups = l_LocalLevel.DefaultMeasureGroups
                    If Not l_CPMeasureGroups Is Nothing AndAlso l_CPMeasureGroups.Count > 0 Then
                        For Each l_CPMeasuresG In l_CPMeasureGroups
                            If Not l_CPMeasuresG.Measures Is Nothing AndAlso l_CPMeasuresG.Measures.Count > 0 Then
                                For Each l_LocalMeasure In l_CPMeasuresG.Measures
                                    ' Side effect of reading the property: every default measure
                                    ' overwrites the text box caption and Tag, so the last default
                                    ' found is the one ParameterExpression later returns.
                                    If l_LocalMeasure.MemberDefault Then
                                        TextBoxMeasure.Text = l_LocalMeasure.MemberCaption
                                        TextBoxMeasure.Tag = l_LocalMeasure
                                    End If
                                    mvarQueryMeasures.Add(l_LocalMeasure)
                                Next l_LocalMeasure
                            End If

                        Next l_CPMeasuresG
                    End If
                    ' User group measures are only added to the list and never become the text
                    ' box's default.
                    l_CPMeasureGroups = l_LocalLevel.UserMeasureGroups
                    If Not l_CPMeasureGroups Is Nothing AndAlso l_CPMeasureGroups.Count > 0 Then
                        For Each l_CPMeasuresG In l_CPMeasureGroups
                            If Not l_CPMeasuresG.Measures Is Nothing AndAlso l_CPMeasuresG.Measures.Count > 0 Then
                                For Each l_LocalMeasure In l_CPMeasuresG.Measures
                                    mvarQueryMeasures.Add(l_LocalMeasure)
                                Next l_LocalMeasure
                            End If

                        Next l_CPMeasuresG
                    End If
                Next l_LocalLevel
            End If
            Return mvarQueryMeasures
        End Get
    End Property

    ''' <summary>
    ''' Refreshes the Remove button after each mouse click on the grid so it follows the current
    ''' row.
    ''' </summary>
    Private Sub GridMembers_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridMembers.MouseUp
        CheckValues()
    End Sub

    Private Sub CheckValues()
        Try
            ' Remove is enabled only when the grid has more than one row and the current row index
            ' is above 0. Errors while reading the grid are ignored and leave the button
            ' unchanged.
            ButtonRemoveMembers.Enabled = GridMembers.Rows.Count > 1 AndAlso GridMembers.Row > 0
        Catch ex As System.Exception
        End Try
    End Sub

#End Region

End Class
End Namespace
