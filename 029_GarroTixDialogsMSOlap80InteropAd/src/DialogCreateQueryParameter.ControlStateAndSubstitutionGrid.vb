' Fills the create-query-parameter dialog from an existing query parameter and its parent query,
' decides whether the OK button may be enabled, and builds the grid of substitution items. The
' parameter overload of InitialiseControlState first runs the parent-query overload and then
' overwrites and extends what it set, with the substitution mode choosing which extra controls get
' filled. GetStatus combines per-field checks and also changes the connect and cube-selection
' controls in MDX mode. UpdateSelection records the text selected in the MDX command box in
' selectedMdxFragmend and re-evaluates GetStatus. The grid's column layout (row number, displayed
' value, substitution value) is shared by both InitSubstitutionGrid overloads and by GetStatus.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubeObjects
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd.Helper
Imports GarroTix.Utility

Imports TextAlignEnum = C1.Win.C1FlexGrid.TextAlignEnum

Partial Public Class DialogCreateQueryParameter
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
#Region " Windows Form Designer generated code "

#End Region

#Region "Locale"

#End Region

#Region "Initialisers"

    Private Sub InitialiseControlState(ByVal MyQueryParameter As  _
        GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter)

        ' The parent overload runs first, so the server name and the link list it sets are
        ' overwritten or rebuilt further down.
        InitialiseControlState(MyQueryParameter.Parent)

        txtParameterName.Text = MyQueryParameter.MdxParameterName
        txtParameterDescription.Text = MyQueryParameter.MdxParameterDescription

        txtDisplayName.Text = MyQueryParameter.DefaultDisplayName

        ' The comparison is exact and case-sensitive, so any other value, including Nothing,
        ' selects the second entry.
        If MyQueryParameter.AllowedSelection = "single" Then
            ComboBoxAllow.SelectedIndex = 0
        Else
            ComboBoxAllow.SelectedIndex = 1
        End If

        ' The parent overload has already added entries to this list, so without the clear they
        ' would appear twice.
        ComboBoxLink.Items.Clear()
        ComboBoxLink.Items.Add("")

        ' Because the blank entry sits at index 0, the counter is incremented before the match
        ' test so it equals the combo index; with visible parameters A and B and LinkedTo = "B",
        ' intFoundAt ends as 2.
        Dim intFoundAt As Integer = -1
        Dim intCounter As Integer = 0

        If mvarParent.HasParameters Then

            For Each MyQueryParameterLoop As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter In mvarParent.QueryParameters
                ' Skipping the parameter's own name keeps it from being offered as a link to
                ' itself.
                If Not (MyQueryParameterLoop.IsHidden OrElse MyQueryParameterLoop.MdxParameterName = MyQueryParameter.MdxParameterName) Then
                    ComboBoxLink.Items.Add(MyQueryParameterLoop.MdxParameterName)
                    intCounter += 1
                    If MyQueryParameterLoop.MdxParameterName = MyQueryParameter.LinkedTo Then
                        intFoundAt = intCounter
                    End If
                End If

            Next
            ' Falls back to the blank entry when LinkedTo matches nothing; when mvarParent has no
            ' parameters the selection is not touched at all.
            ComboBoxLink.SelectedIndex = 0
            If intFoundAt > -1 Then
                ComboBoxLink.SelectedIndex = intFoundAt
            End If

        End If

        ' Only ever sets the box; any other link type leaves it in whatever state it already had.
        If MyQueryParameter.LinkedType = "link_to_uniquename" Then
            CheckBoxLinkToUniqueName.Checked = True
        End If


        txtParameterDefaultValue.Text = MyQueryParameter.MdxParameterDefaultValue
        ' UpdateSelection falls back to this stored fragment when nothing is selected in the MDX
        ' command box.
        selectedMdxFragmend = MyQueryParameter.MdxParameterDefaultValue

        txtParameterStartingPosition.Text = CType(MyQueryParameter.MdxParameterStartPosition, String)
        ' These casts use the enum values directly as list indexes, so each combo's item order
        ' must match its enum's value order.
        cmbItemType.SelectedIndex = CType(MyQueryParameter.MdxParameterItemType, Int32)
        cmbParameterDatatype.SelectedIndex = CType(MyQueryParameter.MdxParameterType, Int32)
        cmbSubstitutionMode.SelectedIndex = CType(MyQueryParameter.MdxParameterSubstitutionMode, Int32)

        ' RuleBased and ServerSubstitution fill nothing beyond the common fields above;
        ' UserDefinedList fills the grid only when the list has items.
        Select Case MyQueryParameter.MdxParameterSubstitutionMode
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.RuleBased
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.ServerSubstitution
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.UserDefinedList

                If Not (MyQueryParameter.MdxParameterSubstitutionList Is Nothing) AndAlso _
                    MyQueryParameter.MdxParameterSubstitutionList.Count > 0 Then
                    InitSubstitutionGrid(MyQueryParameter.MdxParameterSubstitutionList)
                End If

            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.UseMdxString
                ' This replaces the machine name that the parent overload wrote into the server
                ' box.
                txtServerName.Text = MyQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionServerName
                txtDatabaseName.Text = MyQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionDatabaseName
                txtCubeName.Text = MyQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionCubeName
                txtParameterSubstitutionMDX.Text = MyQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionMDX
                cmbMdxSubstitutionDisplay.SelectedIndex = CType(MyQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName, Int32)
                cmbMdxSubstitutionKey.SelectedIndex = CType(MyQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName, Int32)
        End Select
        chkExtendedSelection.Checked = MyQueryParameter.MdxParameterAllowExtendedLevelMember
        If Not String.IsNullOrEmpty(MyQueryParameter.SearchFunction) Then
            SetcomboBoxFromItem(Me.ComboBoxFunction, MyQueryParameter.SearchFunction)
        End If
        If Not String.IsNullOrEmpty(MyQueryParameter.Limit) Then
            SetComboBox(Me.ComboBoxLimit, MyQueryParameter.Limit)

        End If
        If Not String.IsNullOrEmpty(MyQueryParameter.Criteria) Then
            ' Criteria holding the time separator switch on the time function and are split into
            ' the criteria text and the time string.
            If MyQueryParameter.Criteria.Contains(TIME_SEPARATOR) Then
                Me.CheckBoxTimeFunction.Checked = True
                ' Splitting with a count of 2 puts the text before the first separator into
                ' the criteria and everything after it into the time selector, including any
                ' further separators. An empty side stays an empty entry.
                Me.TextBoxCriteria.Text = MyQueryParameter.Criteria.Split(New String() {TIME_SEPARATOR}, 2, StringSplitOptions.None)(0)
                Me.TimeSelector1.TimeString = MyQueryParameter.Criteria.Split(New String() {TIME_SEPARATOR}, 2, StringSplitOptions.None)(1)
            Else

                Me.TextBoxCriteria.Text = MyQueryParameter.Criteria

            End If
        End If
        Me.CheckBoxAutoSearch.Checked = MyQueryParameter.AutoSearch
        Me.CheckBoxAutoSelect.Checked = MyQueryParameter.AutoSelect
        Me.CheckBoxAutoRun.Checked = MyQueryParameter.AutoRun
        Me.CheckBoxRAG.Checked = MyQueryParameter.RAG
        Me.CheckBoxRAGcontroled.Checked = MyQueryParameter.RAGcontroled

    End Sub

    ''' <summary>
    ''' Does nothing when the parent or its MdxCommand is Nothing, which also leaves the link list
    ''' empty.
    ''' </summary>
    Private Sub InitialiseControlState(ByVal MyParent As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase)


        If MyParent Is Nothing Then
        ElseIf MyParent.MdxCommand Is Nothing Then
        Else

            txtMdxCommand.Text = MyParent.DefaultMdxCommand

            InitialiseServerInfo()

            ' Assigned after the InitialiseServerInfo call, so this is the value the box holds
            ' when this method returns.
            txtServerName.Text = System.Environment.MachineName


            ' Added without clearing the list; the parameter overload clears and rebuilds it
            ' afterwards.
            ComboBoxLink.Items.Add("")

            Dim intFoundAt As Integer = -1
            Dim intCounter As Integer = 0

            If mvarParent.HasParameters Then

                For Each MyQueryParameterLoop As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter In mvarParent.QueryParameters
                    ' Unlike the parameter overload, this loop neither excludes any name nor
                    ' selects a linked target.
                    If Not MyQueryParameterLoop.IsHidden Then
                        ComboBoxLink.Items.Add(MyQueryParameterLoop.MdxParameterName)
                    End If

                Next
                ComboBoxLink.SelectedIndex = 0

            End If

        End If
    End Sub

    ''' <summary>
    ''' Get the status of Controls when clicking on the ok button
    ''' </summary>
    ''' <returns>Boolean value resulting into an update or not of the grid control</returns>
    ''' <remarks>Verify that the needed datas are present in the corresponding nodes 
    ''' </remarks>
    Private Function GetStatus() As Boolean
        ' Any exception raised while checking makes the function return False, which keeps OK
        ' disabled.
        Try

            Dim MyStatus As Boolean


            MyStatus = (Len(Trim(txtParameterName.Text)) > 0)
            ' AndAlso stops before the conversion when the text is not numeric; "0" fails the
            ' range test, and a numeric value too large for Int32 throws and lands in the Catch.
            MyStatus = MyStatus AndAlso IsNumeric(txtParameterStartingPosition.Text) AndAlso (CType(txtParameterStartingPosition.Text, Int32) > 0)

            If cmbSubstitutionMode.SelectedIndex = COMBO_SUBSTITUTION_PREDEFINED_LIST Then
                ' Rows.Count includes the header row, so more than one row means at least one
                ' substitution item exists.
                MyStatus = MyStatus And (C1FlexSubstitutionList.Rows.Count > 1)
                For i As Int32 = 1 To C1FlexSubstitutionList.Rows.Count - 1
                    ' Every item row needs non-blank text in both the displayed-value column and
                    ' the substitution-value column.
                    MyStatus = MyStatus And (Len(Trim(C1FlexSubstitutionList(i, 1))) > 0)
                    MyStatus = MyStatus And (Len(Trim(C1FlexSubstitutionList(i, 2))) > 0)
                Next
            End If
            If cmbSubstitutionMode.SelectedIndex = COMBO_SUBSTITUTION_MDX_COMMAND Then

                ' Besides validating, this branch looks up the server named by mvarServerName;
                ' when one is found it is stored in mvarSelectedServer and the connect label is
                ' disabled.
                If Not mvarParent Is Nothing AndAlso Not mvarParent.Client Is Nothing AndAlso Not mvarParent.Client.InteropAdomdServerClient Is Nothing Then
                    If Not mvarParent.Client.InteropAdomdServerClient.Server(mvarServerName, "", "") Is Nothing Then
                        mvarSelectedServer = mvarParent.Client.InteropAdomdServerClient.Server(mvarServerName, "", "")
                        LabelConnect.Enabled = False
                    End If
                End If


                ' Cube selection is enabled only after a server has been found (the label is
                ' disabled) and the server box is not blank.
                cmdSelectCube.Enabled = Not (LabelConnect.Enabled OrElse (Len(Trim(txtServerName.Text)) <= 0))

                MyStatus = MyStatus And (Len(Trim(txtServerName.Text)) > 0)
                MyStatus = MyStatus And (Len(Trim(txtDatabaseName.Text)) > 0)
                MyStatus = MyStatus And (Len(Trim(txtCubeName.Text)) > 0)
                MyStatus = MyStatus And (Len(Trim(txtParameterSubstitutionMDX.Text)) > 0)
            End If
            ' A count of at least one means the level name contains at least one member separator.
            If cmbItemType.SelectedIndex = COMBO_ITEM_TYPE_MEMBER_PROPERTY_UNIQUE_NAME Then
                MyStatus = MyStatus And (Len(Trim(txtMemberPropertyLevelName.Text)) > 0)
                MyStatus = MyStatus And (CountTokens(Trim(txtMemberPropertyLevelName.Text), _
                    TOKEN_MEMBER_SEPARATOR) >= 1)
            End If
            If cmbItemType.SelectedIndex = COMBO_ITEM_TYPE_MEMBER_PROPERTY_VALUE Then
                MyStatus = MyStatus And (Len(Trim(txtMemberPropertyName.Text)) > 0)
                MyStatus = MyStatus And (Len(Trim(txtMemberPropertyLevelName.Text)) > 0)
                MyStatus = MyStatus And (CountTokens(Trim(txtMemberPropertyLevelName.Text), _
                    TOKEN_MEMBER_SEPARATOR) >= 1)
            End If
            GetStatus = MyStatus
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Returns how many times the token occurs, computed as the number of pieces minus one; "a.b.c"
    ''' split on "." gives bounds 0 to 2 and a result of 2, and the floor at zero keeps the result
    ''' from going negative.
    ''' </summary>
    Private Function CountTokens(ByVal MyStringToSearch As String, ByVal MyTokenToFind As String) As Integer
        Dim MyTokens As String()
        MyTokens = Split(MyStringToSearch, MyTokenToFind)
        CountTokens = MyTokens.GetUpperBound(0) - MyTokens.GetLowerBound(0)
        If CountTokens < 0 Then CountTokens = 0
    End Function

    ''' <summary>
    ''' Remembers the current selection in the MDX command box, trims a trailing MEMBERS or CHILDREN
    ''' from it and refreshes the OK button; any exception is swallowed, leaving the button
    ''' unchanged.
    ''' </summary>
    Private Sub UpdateSelection()
        Dim MySelection As String = ""
        Try
            If txtMdxCommand.SelectedText <> "" Then
                MySelection = txtMdxCommand.SelectedText()
                selectedMdxFragmend = MySelection
            Else
                MySelection = selectedMdxFragmend
            End If
            ' TestSelection checks the live selection rather than the stored fragment, so with no
            ' non-blank selection the method returns before the OK button is updated.
            If Not TestSelection() Then
                Exit Sub
            End If

            ' The extra minus one also removes the character before the keyword;
            ' "[Time].[Year].MEMBERS" has 21 characters and keeps 21 - 7 - 1 = 13, giving
            ' "[Time].[Year]".
            If UCase(Microsoft.VisualBasic.Strings.Right(MySelection, Len("MEMBERS"))) = "MEMBERS" Then
                MySelection = Microsoft.VisualBasic.Strings.Left(MySelection, (Len(MySelection) - Len("MEMBERS") - 1))
            End If

            If UCase(Microsoft.VisualBasic.Strings.Right(MySelection, Len("CHILDREN"))) = "CHILDREN" Then
                MySelection = Microsoft.VisualBasic.Strings.Left(MySelection, (Len(MySelection) - Len("CHILDREN") - 1))
            End If

            ButtonOk.Enabled = GetStatus()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Blank or whitespace-only selections count as no selection.
    ''' </summary>
    Private Function TestSelection() As Boolean
        Dim MySelection As String

        MySelection = Trim(txtMdxCommand.SelectedText)
        Return Not String.IsNullOrEmpty(MySelection)
    End Function

    ''' <summary>
    ''' Resets the substitution grid to a header-only layout and enables adding items but not
    ''' deleting them, since the grid then holds no item rows.
    ''' </summary>
    Private Sub InitSubstitutionGrid()
        Const mvarColWidthNo As Int32 = 30
        Const mvarColWidthDisp As Int32 = 200
        Const mvarColWidthVal As Int32 = 200


        cmdListItemAdd.Enabled = True
        cmdListItemDelete.Enabled = False
        ' Add Styles 
        Dim stlFixedRow As C1.Win.C1FlexGrid.CellStyle
        Dim stlFixedCol As C1.Win.C1FlexGrid.CellStyle

        stlFixedRow = C1FlexSubstitutionList.Styles.Add("FixedRow")
        With stlFixedRow
            .Font = New Drawing.Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
            .BackColor = SystemColors.ControlLight
            .ForeColor = SystemColors.ControlText
            .TextAlign = TextAlignEnum.CenterCenter
        End With

        stlFixedCol = C1FlexSubstitutionList.Styles.Add("FixedCol")
        With stlFixedCol
            .Font = New Drawing.Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
            .BackColor = SystemColors.ControlLight
            .ForeColor = SystemColors.ControlText
            .TextAlign = TextAlignEnum.LeftCenter
        End With

        With Me.C1FlexSubstitutionList
            ' Redraw stays off while the grid is reshaped so it repaints once at the end.
            .Redraw = False
            .Rows.Count = 0
            .Rows.Fixed = 0
            .Cols.Count = 0
            .Cols.Fixed = 0
            .Clear()
            .Styles.Clear()
            .Styles.EmptyArea.BackColor = SystemColors.ControlLight

            ' Init
            .Rows.Count = 1 ' just headers
            .Cols.Count = 3 ' 2 columns Item,Value

            ' One for the header
            .Rows.Fixed = 1
            ' The fixed first column holds the row numbers written by the other overload.
            .Cols.Fixed = 1

            ' Set Columns Width
            .Cols(0).Width = mvarColWidthNo
            .Cols(1).Width = mvarColWidthDisp
            .Cols(2).Width = mvarColWidthVal


            .Rows(0).Style = stlFixedRow
            .Cols(0).Style = stlFixedCol

            .Item(0, 0) = "No."
            .Item(0, 1) = "Displayed value"
            .Item(0, 2) = "Substitution value"

            .Refresh()
            .Redraw = True
        End With

    End Sub


    ''' <summary>
    ''' Appends one row per item after the rows already in the grid, so a reset to the header-only
    ''' layout must come first to get rows numbered from 1.
    ''' </summary>
    Private Sub InitSubstitutionGrid(ByVal MyMdxParameterSubstitutionList As  _
        GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionItems)

        If MyMdxParameterSubstitutionList Is Nothing Then
        ElseIf MyMdxParameterSubstitutionList.Count <= 0 Then
        Else


            Dim MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionItem

            With Me.C1FlexSubstitutionList
                .Redraw = False
                For Each MyItem In MyMdxParameterSubstitutionList
                    .Rows.Count = .Rows.Count + 1
                    ' Column 0 receives the new row's index, which is 1 for the first item because
                    ' the header occupies row 0.
                    .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                    .Item(.Rows.Count - 1, 1) = MyItem.MdxSubstitutionDisplayName
                    .Item(.Rows.Count - 1, 2) = MyItem.MdxSubstitutionKeyName
                Next

                .Refresh()
                .Redraw = True
            End With
        End If
    End Sub

#End Region

End Class
